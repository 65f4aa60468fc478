' Fills the culvert results grid from the per-culvert result tables and feeds the selected grid
' row to the culvert plots. All tables are indexed by the shared CulvNo and a 1-based point index,
' and grid row K holds point K+1. Changing the grid selection copies that point's values into the
' single-value-per-culvert arrays, then calls PlotDirectorCulv to redraw. NothingToPlot redraws
' whichever culvert or channel diagram is selected by the checked radio button. The channel canvas
' is laid out and plotted once when it loads.
Imports System.Deployment.Application
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Threading



Imports C1.WPF
Imports C1.WPF.FlexGrid

Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended

Imports WpfTransform = System.Windows.Media.Transform

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Update Grids and Plots"
    ''' <summary>
    ''' Rebuilds the grid from scratch for the current CulvNo. Columns 16 to 20 are shared: they
    ''' show scour, apron or EGL values, depending on the checked radio button.
    ''' </summary>
    Public Sub UpdateCulvOutputGrid()
        CulvOutputGrid.Rows.Clear()

        'Add in empty rows for data
        For ItemIndex = 1 To NPoints(CulvNo)
            ' All rows are added before filling, so grid row K always stays aligned with table
            ' index K+1, even when a point is skipped below. The selection handler depends on that
            ' alignment.
            CulvOutputGrid.Rows.Add(New Row)
        Next

        Dim K As Integer

        For ItemIndex = 1 To NPoints(CulvNo)
            K = ItemIndex - 1
            ' A point with zero or negative flow keeps its empty row but gets no values.
            If FlowTable(CulvNo, ItemIndex) <= 0 Then
                Continue For
            End If
            ' Rational method only. The search starts at QIndex = ItemIndex and looks for a
            ' rational flow exactly equal to this point's flow. The first match gives the return
            ' period. If nothing matches up to IdfCount, column 0 stays blank.
            If CuQMethod(CulvNo) = 2 Then
                For QIndex = ItemIndex To IdfCount
                    If FlowTable(CulvNo, ItemIndex) = CulvertRationalFlowTable(CulvNo, QIndex) Then
                        CulvOutputGrid(K, 0) = GetReturnPeriod(QIndex)
                        Exit For
                    End If
                Next
            End If
            CulvOutputGrid(K, 1) = Format(FlowTable(CulvNo, ItemIndex), UnitFormat)
            ' Column 2 is FlowTable minus FlowTotalTable for the same point; for example, 120 and
            ' 100 give 20.
            CulvOutputGrid(K, 2) = Format(FlowTable(CulvNo, ItemIndex) - FlowTotalTable(CulvNo, ItemIndex), UnitFormat)
            CulvOutputGrid(K, 3) = Format(FlowTotalTable(CulvNo, ItemIndex), UnitFormat)
            CulvOutputGrid(K, 4) = Format(CulvertChannelVelocityTable(CulvNo, ItemIndex), UnitFormat)
            CulvOutputGrid(K, 5) = Format(DownstreamVelocityTable(CulvNo, ItemIndex), UnitFormat)
            CulvOutputGrid(K, 6) = Format(UpstreamVelocityTable(CulvNo, ItemIndex), UnitFormat)
            CulvOutputGrid(K, 7) = Format(DownstreamDepthTable(CulvNo, ItemIndex), UnitFormat)
            CulvOutputGrid(K, 8) = Format(UpstreamDepthTable(CulvNo, ItemIndex), UnitFormat)
            CulvOutputGrid(K, 9) = Format(NormalDepthTable(CulvNo, ItemIndex), UnitFormat)
            CulvOutputGrid(K, 10) = Format(CriticalDepthTable(CulvNo, ItemIndex), UnitFormat)
            CulvOutputGrid(K, 11) = Format(HglDownDepthTable(CulvNo, ItemIndex), UnitFormat)
            CulvOutputGrid(K, 12) = Format(HglDownTable(CulvNo, ItemIndex), UnitFormat)
            CulvOutputGrid(K, 13) = Format(HglUpTable(CulvNo, ItemIndex), UnitFormat)
            CulvOutputGrid(K, 14) = Format(HglEnergyTable(CulvNo, ItemIndex), UnitFormat)
            ' Column 15 is the energy level above the upstream invert, divided by PRise. For
            ' example, energy 105, InvU 100 and PRise 4 give (105 - 100) / 4 = 1.25.
            CulvOutputGrid(K, 15) = Format((HglEnergyTable(CulvNo, ItemIndex) - InvU(CulvNo)) / PRise(CulvNo), UnitFormat)
            ' The three header rows of columns 16 to 20 are relabelled for the checked mode on
            ' each filled row, so the labels always match the values written next to them.
            If RadButCulvScour.IsChecked Then
                'Update columnheaders for scour
                CulvOutputGrid.ColumnHeaders(0, 16) = "SCOUR"
                CulvOutputGrid.ColumnHeaders(0, 17) = "SCOUR"
                CulvOutputGrid.ColumnHeaders(0, 18) = "SCOUR"
                CulvOutputGrid.ColumnHeaders(0, 19) = "SCOUR"
                CulvOutputGrid.ColumnHeaders(0, 20) = "SCOUR"
                CulvOutputGrid.ColumnHeaders(1, 16) = "Depth"
                CulvOutputGrid.ColumnHeaders(1, 17) = "Width"
                CulvOutputGrid.ColumnHeaders(1, 18) = "Length"
                CulvOutputGrid.ColumnHeaders(1, 19) = "Volume"
                CulvOutputGrid.ColumnHeaders(1, 20) = "Location"
                CulvOutputGrid.ColumnHeaders(2, 16) = "(" & UnitFeet & ")"
                CulvOutputGrid.ColumnHeaders(2, 17) = "(" & UnitFeet & ")"
                CulvOutputGrid.ColumnHeaders(2, 18) = "(" & UnitFeet & ")"
                CulvOutputGrid.ColumnHeaders(2, 19) = "(" & UnitVol & ")"
                CulvOutputGrid.ColumnHeaders(2, 20) = "(" & UnitFeet & ")"

                CulvOutputGrid(K, 16) = Format(Scourhs(CulvNo, ItemIndex), UnitFormat)
                CulvOutputGrid(K, 17) = Format(ScourWs(CulvNo, ItemIndex), UnitFormat)
                CulvOutputGrid(K, 18) = Format(ScourLs(CulvNo, ItemIndex), UnitFormat)
                ' The volume's format string comes from FormatL applied to the same volume value,
                ' rather than from UnitFormat.
                CulvOutputGrid(K, 19) = Format(ScourVs(CulvNo, ItemIndex), FormatL(ScourVs(CulvNo, ItemIndex)))
                CulvOutputGrid(K, 20) = Format(ScourLm(CulvNo, ItemIndex), UnitFormat)
            ElseIf RadButCulvApron.IsChecked Then
                CulvOutputGrid.ColumnHeaders(0, 16) = "APRON"
                CulvOutputGrid.ColumnHeaders(0, 17) = "APRON"
                CulvOutputGrid.ColumnHeaders(0, 18) = "APRON"
                CulvOutputGrid.ColumnHeaders(0, 19) = "APRON"
                CulvOutputGrid.ColumnHeaders(0, 20) = "APRON"
                CulvOutputGrid.ColumnHeaders(1, 16) = "Length"
                CulvOutputGrid.ColumnHeaders(1, 17) = "Width"
                CulvOutputGrid.ColumnHeaders(1, 18) = "Depth"
                CulvOutputGrid.ColumnHeaders(1, 19) = "D50"
                CulvOutputGrid.ColumnHeaders(1, 20) = "Velocity"
                CulvOutputGrid.ColumnHeaders(2, 16) = "(" & UnitFeet & ")"
                CulvOutputGrid.ColumnHeaders(2, 17) = "(" & UnitFeet & ")"
                CulvOutputGrid.ColumnHeaders(2, 18) = "(" & UnitFeet & ")"
                CulvOutputGrid.ColumnHeaders(2, 19) = "(" & UnitIn & ")"
                CulvOutputGrid.ColumnHeaders(2, 20) = "(" & UnitVel & ")"

                CulvOutputGrid(K, 16) = Format(ApronL(CulvNo, ItemIndex), UnitFormat)
                CulvOutputGrid(K, 17) = Format(ApronW(CulvNo, ItemIndex), UnitFormat)
                CulvOutputGrid(K, 18) = Format(ApronD(CulvNo, ItemIndex), UnitFormat)
                ' D50 is shown as a whole number in the unit named in its header.
                CulvOutputGrid(K, 19) = Format(ApronD50(CulvNo, ItemIndex), "0")
                CulvOutputGrid(K, 20) = Format(ApronVel(CulvNo, ItemIndex), UnitFormat)
            Else
                ' In any other mode only columns 16 and 17 are reused for EGL values. Columns 18
                ' to 20 are hidden further down.
                CulvOutputGrid.ColumnHeaders(0, 16) = "EGL"
                CulvOutputGrid.ColumnHeaders(0, 17) = "EGL"
                CulvOutputGrid.ColumnHeaders(1, 16) = "Down"
                CulvOutputGrid.ColumnHeaders(1, 17) = "Up"
                CulvOutputGrid.ColumnHeaders(2, 16) = "(" & UnitFeet & ")"
                CulvOutputGrid.ColumnHeaders(2, 17) = "(" & UnitFeet & ")"
                CulvOutputGrid(K, 16) = Format(EglDownTable(CulvNo, ItemIndex), UnitFormat)
                CulvOutputGrid(K, 17) = Format(EglUpTable(CulvNo, ItemIndex), UnitFormat)
            End If

        Next

        ' Column visibility and widths change only when the culvert has points; otherwise the
        ' emptied grid keeps its previous layout.
        If NPoints(CulvNo) > 0 Then
            'Make channel column visible when the Start condition is not normal depth
            If StartHG(CulvNo).StartsWith("Channel") Then
                ' Val reads the last two characters of StartHG. For example, "Channel 3" gives "
                ' 3", which Val reads as 3. The result goes into the shared ZCoord and labels the
                ' channel columns.
                ZCoord = Val(Right(StartHG(CulvNo), 2))
                CulvOutputGrid.ColumnHeaders(1, 4) = "Channel " & Format(ZCoord, "0")
                CulvOutputGrid.ColumnHeaders(1, 11) = "Channel " & Format(ZCoord, "0")
                CulvOutputGrid.Columns(4).Visible = True
                CulvOutputGrid.Columns(11).Visible = True
            Else
                CulvOutputGrid.ColumnHeaders(1, 4) = "Channel"
                CulvOutputGrid.ColumnHeaders(1, 11) = "Channel"

                CulvOutputGrid.Columns(4).Visible = False
                CulvOutputGrid.Columns(11).Visible = False
            End If

            ' The return period column is shown only for the rational method, the only case in
            ' which column 0 is filled.
            If CuQMethod(CulvNo) = 2 Then
                CulvOutputGrid.Columns(0).Visible = True
            Else
                CulvOutputGrid.Columns(0).Visible = False
            End If

            'Show Scour columns or Apron Columns
            If (Scour AndAlso RadButCulvScour.IsChecked) OrElse
               (RadButCulvApron.IsChecked) Then

                'Adjust Columns widths
                For ItemIndex = 0 To CulvOutputGrid.Columns.Count - 1
                    ' When the five extra columns are visible, every column is narrowed to 65. The
                    ' last column then takes the remaining space with a star width.
                    CulvOutputGrid.Columns(ItemIndex).Width = New GridLength(65)
                Next
                CulvOutputGrid.Columns(CulvOutputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

                ' Scour columns become visible only if the Scour flag is also set, although their
                ' values and headers are written whenever the scour button is checked.
                For ItemIndex = 16 To 20
                    CulvOutputGrid.Columns(ItemIndex).Visible = True
                Next

            Else
                'Adjust Columns widths
                For ItemIndex = 0 To CulvOutputGrid.Columns.Count - 1
                    CulvOutputGrid.Columns(ItemIndex).Width = New GridLength(80)
                Next
                CulvOutputGrid.Columns(CulvOutputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

                ' Only columns 18 to 20 are hidden here. Columns 16 and 17 keep whatever
                ' visibility they already had, and in EGL mode they hold the EGL values.
                For ItemIndex = 18 To 20
                    CulvOutputGrid.Columns(ItemIndex).Visible = False
                Next

            End If

            ' Selecting the first cell lets CulvOutputGrid_SelectionChanged load point 1 into the
            ' plot arrays and redraw, when the selection changes.
            CulvOutputGrid.Select(0, 0)
        End If

    End Sub

    ''' <summary>
    ''' The row argument is a 1-based table index, not a grid row. Each per-point result is copied
    ''' into the matching per-culvert array that the plotting routines read. Calling it with an
    ''' index outside the tables' bounds fails on the first array access.
    ''' </summary>
    Public Sub UpdateCulvPlotData(ByVal row As Integer)
        ChannelFlow(CulvNo) = FlowTable(CulvNo, row)
        QTop(CulvNo) = FlowTotalTable(CulvNo, row)
        VelocityDown(CulvNo) = DownstreamVelocityTable(CulvNo, row)
        VelocityUp(CulvNo) = UpstreamVelocityTable(CulvNo, row)
        DepthDown(CulvNo) = DownstreamDepthTable(CulvNo, row)
        DepthUp(CulvNo) = UpstreamDepthTable(CulvNo, row)
        CritDepth(CulvNo) = CriticalDepthTable(CulvNo, row)
        NDepth(CulvNo) = NormalDepthTable(CulvNo, row)
        ChannelHgl(CulvNo) = HglDownDepthTable(CulvNo, row)
        HglDown(CulvNo) = HglDownTable(CulvNo, row)
        HglUp(CulvNo) = HglUpTable(CulvNo, row)
        HglJunction(CulvNo) = HglEnergyTable(CulvNo, row)
        HglJunction1(CulvNo) = HglJunction1Table(CulvNo, row)
        HglJunction2(CulvNo) = HglJunction2Table(CulvNo, row)
        ChannelEgl(CulvNo) = EglDownDepthTable(CulvNo, row)
        EglDown(CulvNo) = EglDownTable(CulvNo, row)
        EglUp(CulvNo) = EglUpTable(CulvNo, row)
        EglJunction(CulvNo) = EglJunctionTable(CulvNo, row)
        VelocityHeadJunction1(CulvNo) = VelocityHeadJunction1Table(CulvNo, row)
        VelocityHeadJunction2(CulvNo) = VelocityHeadJunction2Table(CulvNo, row)
        Jump(CulvNo) = JumpTable(CulvNo, row)
        InlControl(CulvNo) = InletControlFlagTable(CulvNo, row)
        InletControl(CulvNo) = InletCtl(CulvNo, row)
        JumpLocation(CulvNo) = JumpLengthTable(CulvNo, row)
        JmpLen(CulvNo) = JumpThresholdTable(CulvNo, row)
        RdTopWid(CulvNo) = RoadTopWidth(CulvNo, row)
        '===== Scour for Culvert =====
        ScourDepth(CulvNo) = Scourhs(CulvNo, row)
        ScourLength(CulvNo) = ScourLs(CulvNo, row)
        ScourWidth(CulvNo) = ScourWs(CulvNo, row)
        ScourLoc(CulvNo) = ScourLm(CulvNo, row)
        ScourVol(CulvNo) = ScourVs(CulvNo, row)
        ScourApronD50(CulvNo) = ApronD50(CulvNo, row)
        ScourApronL(CulvNo) = ApronL(CulvNo, row)
        ScourApronD(CulvNo) = ApronD(CulvNo, row)
        ScourApronW(CulvNo) = ApronW(CulvNo, row)
        ScourApronVel(CulvNo) = ApronVel(CulvNo, row)
        ScourApronClass(CulvNo) = ApronClass(CulvNo, row)
    End Sub

#End Region
    Private Sub CulvOutputGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) _
        Handles CulvOutputGrid.SelectionChanged
        ' BottomRow is 0-based, so adding 1 turns grid row K back into table index K+1, matching
        ' the layout built by UpdateCulvOutputGrid.
        Dim row = CulvOutputGrid.Selection.BottomRow + 1
        UpdateCulvPlotData(row)
        PlotDirectorCulv()
    End Sub

    Private Sub CheckEGLCulv_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles CheckEGLCulv.Click
        ' Toggling the EGL check only redraws; the plot data from the last selected row is kept.
        PlotDirectorCulv()
    End Sub

    ''' <summary>
    ''' The radio buttons are tested in order and only the first checked one is drawn. A task other
    ''' than "Culvert" or "Channel" only collapses the status bar.
    ''' </summary>
    Public Sub NothingToPlot(Task As String)
        'Hide the status bar here so other plots will still work
        StatusBar.Visibility = Windows.Visibility.Collapsed
        'Clean the diagrams when there is no data to be calculated while switching between different SSubsection

        Select Case Task
            Case "Culvert"
                If RadButCulvProfile.IsChecked Then
                    PlotCulvProfDiagram()
                ElseIf RadButCulvSect.IsChecked Then
                    PlotCulvSecDiagram()
                ElseIf RadButCulvPlan.IsChecked Then
                    PlotCulvPlanDiagram()
                ElseIf RadButCulvRating.IsChecked Then
                    PlotCulvRatingTableDiagram()
                ElseIf RadButCulvScour.IsChecked Then
                    PlotCulvScourDiagram()
                ElseIf RadButCulvApron.IsChecked Then
                    PlotCulvApronDiagram()
                End If
            Case "Channel"
                If RadButChSect.IsChecked Then
                    ' ChType 0 to 3 selects rectangular, trapezoidal, triangular or user-defined
                    ' drawing; any other value draws nothing.
                    Select Case ChType(ChannelNumber)
                        Case 0
                            PlotChRectDiagram()
                        Case 1
                            PlotChTrapDiagram()
                        Case 2
                            PlotChTriangDiagram()
                        Case 3
                            PlotChUserDefDiagram()
                    End Select

                ElseIf RadButChRating.IsChecked Then
                    PlotChRatingDiagram()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' The canvas is measured with unlimited space and then arranged to CanvasCu's actual size, so
    ''' it has a layout before PlotDirectorCh first draws on it.
    ''' </summary>
    Private Sub CanvasCh_Loaded(sender As Object, e As RoutedEventArgs) Handles CanvasCh.Loaded
        CanvasCh.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        CanvasCh.Arrange(New Rect(0, 0, CanvasCu.ActualWidth, CanvasCu.ActualHeight))
        PlotDirectorCh()
    End Sub

End Class
