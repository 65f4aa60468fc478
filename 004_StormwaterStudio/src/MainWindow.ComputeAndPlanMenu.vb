' Runs the storm-sewer computation selected on the Compute tab and builds the transposed
' line-input grid. GoCompute reads the option controls into Cap, lets DataCheck run, and can clear
' pipe sizes or inverts first. It then dispatches on Cap to flow, design or capacity routines that
' share module-level line arrays indexed 1 to LastLineNo. Each path takes an undo snapshot before
' it changes data and aborts through ResultsAreCurrent and ErrorCalcStop, after which only the
' selected tab is redrawn. The plan menu handlers just redraw the plan, and SetupPipesInputGrid
' lays out one field per row with the current line's values in column 0.
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Math
Imports System.Windows.Documents
Imports Microsoft.Windows.Controls.Ribbon


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Runs one computation pass: sets options from the controls, checks data, optionally resets
    ''' lines, analyzes by Cap, then refreshes views. Every early exit leaves ResultsAreCurrent
    ''' False and ErrorCalcStop cleared, so the next run starts clean.
    ''' </summary>
    Public Sub GoCompute()
        Syst = 1            ' if computeToolStripButton_Click was used, assure that Syst = 1
        ' DivRatio is cleared and the return period reloaded at the start of every run, so nothing
        ' carries over from a previous pass.
        DivRatio = 0
        GetRtnP()
        ' Cap comes from the radio buttons: CAP1Rad gives 1, or 2 when CAP2Chk is also checked,
        ' and CAP3Rad gives 3 together with the follow-ground choice. If neither radio is checked,
        ' Cap keeps whatever value it already had.
        If CAP1Rad.IsChecked Then
            Cap = 1
            If CAP2Chk.IsChecked Then Cap = 2
        ElseIf CAP3Rad.IsChecked Then
            Cap = 3
            FollowGrade = FollowGrndChk.IsChecked
        End If


        ' ==============================================================================================================
        '   Data Check
        ' ==============================================================================================================

        DataCheck()

        ' ==============================================================================================================
        '   Perform Undo Reset Pipes, Reset Pipe Invert
        '   Reset Pipes may be done for any system (Cap = 0 to Cap = 4)
        '   Reset Inverts may be done for Restricted and Full system (Cap = 0 to Cap = 2).
        ' ==============================================================================================================

        If Not (Cap = 10) Then
            ' An undo snapshot is taken here only for Cap 0 to 2. Cap 3 takes its own snapshot
            ' before designing, and Cap 4 resets without one.
            If ResetPipeSizeChk.IsChecked Or ResetInvChk.IsChecked Then
                If Cap <= 2 Then
                    SaveUndo()                            'BACK:ZZZ
                    ButRedo.IsEnabled = False
                    ButUndo.IsEnabled = True
                    If ResetPipeSizeChk.IsChecked Then
                        ButUndo.ToolTip = "Undo Reset Pipe Sizes"
                        ButRedo.ToolTip = "Redo Reset Pipe Sizes"
                    Else
                        ButUndo.ToolTip = "Undo Reset Inverts"
                        ButRedo.ToolTip = "Redo Reset Inverts"
                    End If
                    ' The tooltips are stored under the current urIndex so that this undo step
                    ' keeps the label describing what it reverses.
                    undoToolTip(urIndex) = ButUndo.ToolTip
                    redoToolTip(urIndex) = ButRedo.ToolTip
                End If
            End If

            ' The error flag is cleared before any routine that may set it, so a stale flag cannot
            ' abort this run.
            ErrorCalcStop = False

            If ResetPipeSizeChk.IsChecked Then
                ' Clears size and line type and sets BaseNodeCount to 1 for every line whose LType
                ' is not 3, leaving those lines untouched.
                For CursorX = 1 To LastLineNo
                    If Not (LType(CursorX) = 3) Then
                        PRise(CursorX) = 0
                        PSpan(CursorX) = 0
                        LType(CursorX) = 0
                        BaseNodeCount(CursorX) = 1
                    End If
                Next CursorX
            End If

            If ResetInvChk.IsChecked Then
                For CursorX = 1 To LastLineNo
                    ' VB evaluates And before Or, so InvD is kept when the line is an outfall
                    ' (DnsLn 0) and HoldOutfallInvChk is checked, or whenever LType is 3. InvU is
                    ' cleared on every line except LType 3.
                    If DnsLn(CursorX) = 0 And HoldOutfallInvChk.IsChecked Or LType(CursorX) = 3 Then
                    Else
                        InvD(CursorX) = 0
                    End If
                    If Not (LType(CursorX) = 3) Then
                        InvU(CursorX) = 0
                    End If
                Next CursorX
            End If

            ' ==============================================================================================================
            '   Perform Analysis
            ' ==============================================================================================================

            Select Case Cap
                Case 0, 1, 2
                    FlowCalc()

                    ' FlowCalc may set ErrorCalcStop; the run stops before any warning or undo is
                    ' produced.
                    If ErrorCalcStop Then
                        ResultsAreCurrent = False
                        ErrorCalcStop = False
                        Exit Sub
                    End If
                    For CursorX = LastLineNo To 1 Step -1
                        If QCh(CursorX) <= 0 And Not ErrorCalcStop Then
                            Msg = "Line " & Format(CursorX, "##0") & " has no flow"
                            If UseInletCaptured Then
                                Msg = Msg & vbCr & vbCr & "Tip: 'Use inlet captured flows' is checked ON in the Calculations tab." &
                                    vbCr & "Consider checking OFF as only inlets will be able to capture flow."
                            End If
                            ' A return period of 0 is singled out as a likely cause of zero flow.
                            If RtnP = 0 Then
                                Msg = Msg & vbCr & vbCr & "Please check the Return Period on Compute tab"
                            End If
                            Msg = Msg & vbCr & vbCr & "Click Ok to continue"
                            Dim dialog = MessageBox.Show(Msg, "WARNING", MessageBoxButton.OKCancel, MessageBoxImage.Warning, MessageBoxResult.OK)
                            If dialog = Windows.MessageBoxResult.Cancel Then
                                ResultsAreCurrent = False
                                ErrorCalcStop = False
                                Exit Sub
                            End If
                        End If
                    Next

                    ' When neither reset was requested, one undo point is taken, and only if some
                    ' line lacks an invert, rise or span. Exit For keeps it to a single snapshot.
                    ' When a reset was requested, the snapshot was already taken above.
                    If Not (ResetPipeSizeChk.IsChecked) Then                                                   '  BACK:AAA
                        If Not (ResetInvChk.IsChecked) Then
                            For CursorX = 1 To LastLineNo
                                If InvD(CursorX) = 0 Or InvU(CursorX) = 0 Or PRise(CursorX) = 0 Or PSpan(CursorX) = 0 Then
                                    SaveUndo()                      'BACK:ZZZ
                                    ButRedo.IsEnabled = False
                                    ButUndo.IsEnabled = True
                                    ButUndo.ToolTip = "Undo Analysis w/ Design"
                                    ButRedo.ToolTip = "Redo Analysis w/ Design"
                                    undoToolTip(urIndex) = ButUndo.ToolTip
                                    redoToolTip(urIndex) = ButRedo.ToolTip
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' The wait cursor covers only Calc, which is the long step of this branch.
                    Me.Cursor = Cursors.Wait
                    Calc()
                    Me.Cursor = Cursors.Arrow

                Case 3
                    ' Unlike Cap 0 to 2, ErrorCalcStop is not tested after FlowCalc here. A set
                    ' flag only suppresses the no-flow warnings and is acted on after the Select.
                    FlowCalc()
                    For CursorX = LastLineNo To 1 Step -1
                        If QCh(CursorX) <= 0 And Not ErrorCalcStop Then
                            Msg = "Line " & Format(CursorX, "##0") & " has no flow"
                            If UseInletCaptured Then
                                Msg = Msg & vbCr & vbCr & "Tip: 'Use inlet captured flows' is checked ON in the Calculations tab." &
                                vbCr & "Consider checking OFF as only inlets will be able to capture flow."
                            End If
                            Msg = Msg & vbCr & vbCr & "Click Ok to continue"
                            Dim dialog = MessageBox.Show(Msg, "WARNING", MessageBoxButton.OKCancel, MessageBoxImage.Warning, MessageBoxResult.OK)
                            If dialog = Windows.MessageBoxResult.Cancel Then
                                ResultsAreCurrent = False
                                ErrorCalcStop = False
                                Exit Sub
                            End If
                        End If
                    Next
                    ' A zero surface elevation at either end of any line stops the design with no
                    ' option to continue. The design steps below need both ends.
                    For CursorX = 1 To LastLineNo        'Check for missing surface elevations 
                        If EndElevations(CursorX) = 0 Or GroundElevationDown(CursorX) = 0 Then
                            Msg = "Surface elevation missing at Line " & Format(CursorX, "##0")
                            MessageBox.Show(Msg, "Data Missing", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            ResultsAreCurrent = False
                            ErrorCalcStop = False
                            Exit Sub
                        End If
                    Next

                    ' The snapshot is taken unconditionally, because the design overwrites inverts
                    ' and sizes on every line whose LType is not 3.
                    SaveUndo()                        'BACK:ZZZ
                    ButRedo.IsEnabled = False
                    ButUndo.IsEnabled = True
                    ButUndo.ToolTip = "Undo Full Design"
                    ButRedo.ToolTip = "Redo Full Design"
                    undoToolTip(urIndex) = ButUndo.ToolTip
                    redoToolTip(urIndex) = ButRedo.ToolTip

                    ' This clears indices 0 through Max rather than only 1 to LastLineNo, so stale
                    ' values beyond the last line are cleared as well.
                    For CursorX = 0 To Max
                        If Not (LType(CursorX) = 3) Then
                            InvD(CursorX) = 0
                            InvU(CursorX) = 0
                            PRise(CursorX) = 0
                            PSpan(CursorX) = 0
                            BaseNodeCount(CursorX) = 1
                        End If
                    Next CursorX

                    ' CursorX starts one past the last line and is decremented before use, so
                    ' DesignPipes runs for LastLineNo down to 1. With LastLineNo 2 the values used
                    ' are 2, then 1, and the loop ends when CursorX reaches 1.
                    CursorX = LastLineNo + 1
                    Do While CursorX > 1
                        CursorX = CursorX - 1
                        If Not (LType(CursorX) = 3) Then
                            DesignPipes(CursorX)                               'calculate the pipe size and placement for line i
                        End If
                    Loop
                    Me.Cursor = Cursors.Wait
                    Calc()
                    Me.Cursor = Cursors.Arrow

                ' Cap 4 replaces each line's flow with its computed capacity QCap, then runs Calc
                ' on those flows.
                Case 4
                    For CursorX = 1 To LastLineNo
                        CapacityCalc(CursorX)
                        QCh(CursorX) = QCap(CursorX)
                    Next
                    ' Any line with capacity of zero or less makes the HGL impossible, so this is
                    ' a hard stop rather than an OK/Cancel warning.
                    For CursorX = LastLineNo To 1 Step -1
                        If QCh(CursorX) <= 0 Then
                            Msg = "Line " & Format(CursorX, "##0") & " has no flow. Cannot compute HGL."
                            MessageBox.Show(Msg, "Data Error")
                            ResultsAreCurrent = False
                            ErrorCalcStop = False
                            Exit Sub
                        End If
                    Next
                    Calc()
            End Select

            ' ==============================================================================================================
            '   Perform Analysis additional procedures independent of above
            ' ==============================================================================================================

            For CursorX = 1 To LastLineNo
                ' Applies to outfall lines (DnsLn 0) whose LType is not 3 and whose OutFallType is
                ' 4, which is the zero-based position of Riprap Apron in Outfallcmb. The flow is
                ' split by BaseNodeCount: for example, 30 with a count of 2 passes 15 to
                ' ComputeApron.
                If DnsLn(CursorX) = 0 And Not (LType(CursorX) = 3) And OutFallType(CursorX) = 4 Then
                    ComputeApron(QCh(CursorX) / BaseNodeCount(CursorX), CursorX)
                End If
            Next

            ' ==============================================================================================================
            '   Finished Analysis
            ' ==============================================================================================================

            If ErrorCalcStop Then                               '  Flag was true during code.
                ' Any routine may have set the flag during the pass; results are then marked stale
                ' and the views below are not refreshed.
                ResultsAreCurrent = False
                ErrorCalcStop = False
                ' To prevent bouncing from input grid to compute and back.
                ' If error exit sub from anywhere in this module, it is best to show the error message
                ' box in the module just prior to the Exit Sub command. Otherwise u/r grid changes
                ' may have resulted in your control to be lost and then you must click the
                ' MessageBox to get control back.            
                Exit Sub
            End If
            ' Results count as current only when the whole pass ends with the flag clear.
            ResultsAreCurrent = True
        Else
            ' When Cap is 10 no analysis runs. Results are marked stale and the status bar, input
            ' grid and any open profile, surface or results tab are refreshed from the unchanged
            ' data.
            ResultsAreCurrent = False
            StatusBarNoLines.Text = "Line No. = " & Format(LineNo, "##0")
            CanvasSelectorMU(False)
            UpdateLinesInputGrid()
            If ProfileTab.IsSelected Then
                ' YTicks is reset unless the profile is being edited, so the editor keeps its
                ' current vertical scale.
                If Not IsEditingProfile Then YTicks = 0
                DrawProfile()
            End If
            If SurfaceTab.IsSelected Then
                Me.IsEditingSurface = False
                DrawSurface()
            End If
            If ResultsTab.IsSelected Then UpdateResultsGrids()
            Exit Sub
        End If
        ' After a successful run only the selected tab is redrawn, but the input grid is always
        ' updated because the run may have changed sizes and inverts.
        If ProfileTab.IsSelected Then   'AFTER CALC 
            If Not IsEditingProfile Then YTicks = 0 'Draws Profile w/ HGL
            DrawProfile()
        ElseIf PlanTab.IsSelected Then
            RefreshPlan()
        ElseIf SurfaceTab.IsSelected Then
            IsEditingSurface = False
            DrawSurface()
        ElseIf ResultsTab.IsSelected Then
            UpdateResultsGrids()
        End If
        UpdateLinesInputGrid()
        ' The status bar shows the return period that GetRtnP loaded for this run.
        StatusBarActiveStorm.Text = "Frequency = " & Format(RtnP, "##0") & "-yr"
    End Sub

    ''' <summary>
    ''' Each plan display toggle below only redraws the plan.
    ''' </summary>
    Private Sub MenuLineNumbers_Click(sender As Object, e As RoutedEventArgs) Handles MenuLineNumbers.Click

        RefreshPlan()
    End Sub

    Private Sub MenuInletIDs_Click(sender As Object, e As RoutedEventArgs) Handles MenuInletIDs.Click

        RefreshPlan()
    End Sub

    Private Sub MenuGutterLines_Click(sender As Object, e As RoutedEventArgs) Handles MenuGutterLines.Click

        RefreshPlan()
    End Sub

    Private Sub MenuLineIDs_Click(sender As Object, e As RoutedEventArgs) Handles MenuLineIDs.Click

        RefreshPlan()
    End Sub

    Private Sub MenuSurface_Click(sender As Object, e As RoutedEventArgs) Handles MenuSurface.Click

        ' MenuSurface is the one toggle copied into a field, ShowSurface, before the redraw.
        ' IsChecked.Value assumes the item is never in an indeterminate state.
        ShowSurface = MenuSurface.IsChecked.Value
        RefreshPlan()
    End Sub


    Private Sub MenuShowDrainage_Click(sender As Object, e As RoutedEventArgs) Handles MenuShowDrainage.Click

        RefreshPlan()
    End Sub


    ''' <summary>
    ''' Builds the transposed input grid: 26 rows, one per field, with the current line's values in
    ''' column 0. Group rows 1, 9, 18 and 22 act as read-only section captions, and rows 10, 21 and
    ''' 25 host combo boxes.
    ''' </summary>
    Public Sub SetupPipesInputGrid()

        ''# # Set the heading column width and alignment
        With LinesInputGrid.RowHeaders
            ' The row header column holds the field labels, so it is right-aligned to sit against
            ' the value column.
            .Columns(0).Width = New GridLength(150)
            CType(.Columns(0), RowCol).HorizontalAlignment = HorizontalAlignment.Right
        End With

        ''# # Set the first column width to 150
        LinesInputGrid.Columns(0).Width = New GridLength(150)
        CType(LinesInputGrid.Columns(0), RowCol).HorizontalAlignment = HorizontalAlignment.Center
        ' Marquee is the selection outline, drawn one pixel thick here.
        LinesInputGrid.Marquee.StrokeThickness = 1
        With LinesInputGrid.ColumnHeaders
            .Rows(0).Height = "25"
            CType(.Rows(0), RowCol).HorizontalAlignment = HorizontalAlignment.Center
            CType(.Rows(0), RowCol).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            ' The column header shows the current LineNo, marking which line's values column 0
            ' holds.
            .Item(0, 0) = Format(LineNo, "##0")
        End With

        LinesInputGrid.TopLeftCells(0, 0) = "Line Number "
        CType(LinesInputGrid.TopLeftCells.Columns(0), RowCol).HeaderHorizontalAlignment = HorizontalAlignment.Right
        CType(LinesInputGrid.TopLeftCells.Columns(0), RowCol).HeaderFontFamily = New System.Windows.Media.FontFamily("Arial Bold")

        ''# Fill the grid with text
        LinesInputGrid.Rows.Clear()
        LinesInputGrid.Visibility = Visibility.Visible
        LinesInputGrid.CellFactory = New MyCellFactory

        ' Rows are added in index order, so this sequence fixes every row number used below.
        ' Inserting a row here would shift each label, group row and combo box that follows.
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 0
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)       ' row 1
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 2
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 3
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 4
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 5
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 6
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 7
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 8
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)       ' row 9
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 10
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 11
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 12
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 13
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 14
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 15
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 16
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 17
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)       ' row 18
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 19
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 20
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 21
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)       ' row 22
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 23
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 24
        LinesInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)            ' row 25

        With LinesInputGrid

            'Sets the alignment the same as 'values' column
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).IsReadOnly = False

            .RowHeaders.Item(0, 0) = "Line Id "
            .RowHeaders.Item(2, 0) = "Downstream Line No "
            .RowHeaders.Item(3, 0) = "Line Length (" & UnitFeet & ") "
            .RowHeaders.Item(4, 0) = "Deflection Angle (deg) "
            .RowHeaders.Item(5, 0) = "X Dn (" & UnitFeet & ") "
            .RowHeaders.Item(6, 0) = "Y Dn (" & UnitFeet & ") "
            .RowHeaders.Item(7, 0) = "X (" & UnitFeet & ") "
            .RowHeaders.Item(8, 0) = "Y (" & UnitFeet & ") "
            .RowHeaders.Item(10, 0) = "Line Shape "
            .RowHeaders.Item(11, 0) = "Line Rise (" & UnitIn & ") "
            .RowHeaders.Item(12, 0) = "Line Span (" & UnitIn & ") "
            ' The invert and surface rows are addressed through IeDnRow, IeUpRow, GeDnRow and
            ' GeUpRow. Their values must fall on the rows added above and must not collide with
            ' the literal row numbers.
            .RowHeaders.Item(IeDnRow, 0) = "Invert Elev Dn (" & UnitFeet & ") "
            .RowHeaders.Item(14, 0) = "Slope of Invert (%) "
            .RowHeaders.Item(IeUpRow, 0) = "Invert Elev Up (" & UnitFeet & ") "
            .RowHeaders.Item(16, 0) = "No. Barrels "
            .RowHeaders.Item(17, 0) = "Manning's n "
            .RowHeaders.Item(GeDnRow, 0) = "Surface Elev Dn (" & UnitFeet & ") "
            .RowHeaders.Item(GeUpRow, 0) = "Surface Elev Up (" & UnitFeet & ") "
            .RowHeaders.Item(21, 0) = "Benching "
            .RowHeaders.Item(23, 0) = "Tailwater Elev (" & UnitFeet & ") "
            .RowHeaders.Item(24, 0) = "Send Outflow to Line: "
            .RowHeaders.Item(25, 0) = "Outfall Structure "
        End With

        LinesInputGrid.Item(1, 0) = "Alignment"
        ' Marking the group rows read-only keeps the section captions from being edited like
        ' values.
        LinesInputGrid.Rows(1).IsReadOnly = True
        LinesInputGrid.Item(9, 0) = "Physical"
        LinesInputGrid.Rows(9).IsReadOnly = True
        LinesInputGrid.Item(18, 0) = "Structure"
        LinesInputGrid.Rows(18).IsReadOnly = True
        LinesInputGrid.Item(22, 0) = "Outfall"
        LinesInputGrid.Rows(22).IsReadOnly = True

        ' Each combo box is placed into its cell as the cell value, with SelectedIndex 0 as the
        ' default. Negative horizontal margins let it fill the cell width, and IsTabStop False
        ' keeps keyboard tabbing in the grid.
        LineTypeSelector = New ComboBox
        LineTypeSelector.Margin = New Thickness(-2, 1.5, -2, 1.5)
        LineTypeSelector.Padding = New Thickness(5, 2, 0, 0)
        LineTypeSelector.IsTabStop = False
        LineTypeSelector.Background = LinesInputGrid.Background
        LineTypeSelector.Items.Add("Circular")
        LineTypeSelector.Items.Add("Rectangular")
        LineTypeSelector.Items.Add("Elliptical")
        LineTypeSelector.Items.Add("Open Channel")
        LineTypeSelector.Items.Add("Arch")
        LineTypeSelector.SelectedIndex = 0
        LinesInputGrid.Item(10, 0) = LineTypeSelector

        Benchcmb = New ComboBox
        Benchcmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
        Benchcmb.Padding = New Thickness(5, 2, 0, 0)
        Benchcmb.IsTabStop = False
        Benchcmb.Background = LinesInputGrid.Background
        Benchcmb.Items.Add("Depressed")
        Benchcmb.Items.Add("Flat")
        Benchcmb.Items.Add("Half Benched")
        Benchcmb.Items.Add("Full Benched")
        Benchcmb.Items.Add("Improved")
        Benchcmb.SelectedIndex = 0
        LinesInputGrid.Item(21, 0) = Benchcmb

        Outfallcmb = New ComboBox
        Outfallcmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
        Outfallcmb.Padding = New Thickness(5, 2, 0, 0)
        Outfallcmb.IsTabStop = False
        Outfallcmb.Background = LinesInputGrid.Background
        Outfallcmb.Items.Add("Open Pipe")
        Outfallcmb.Items.Add("Endwall")
        Outfallcmb.Items.Add("Circular MH")
        Outfallcmb.Items.Add("Junction Box")
        Outfallcmb.Items.Add("Riprap Apron")
        Outfallcmb.SelectedIndex = 0
        LinesInputGrid.Item(25, 0) = Outfallcmb
        ' Row 25 is read-only, so only the combo box it hosts takes input.
        LinesInputGrid.Rows(25).IsReadOnly = True


        ' The last column takes the remaining width as a star column. MinWidth 1 stops it
        ' collapsing to nothing when the window is narrow.
        LinesInputGrid.Columns(LinesInputGrid.Columns.Count - 1).MinWidth = 1
        LinesInputGrid.Columns(LinesInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
    End Sub


End Class
