' Handles ribbon and editing commands for a storm-drain network of Lines kept in shared per-line
' arrays indexed 1 to LastLineNo. LineNo is the current line, DnsLn gives each line's downstream
' line, and SelSet with NLines holds the selection. The add and delete handlers save an undo
' state, change the arrays and redraw the plan, profile and surface views. The unit radio buttons
' restart the project, and the pipe-material radio buttons swap drawing brushes. The profile
' inventory buttons walk along the selected path and shift one invert to meet a neighbour;
' ButIRevert restores the elevations that UndoISave copied on arrival at the line, and SaveChart
' writes a canvas to an image file.
Imports System
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Adds a new line upstream of the current line, or of the previous last line when nothing is
    ''' selected. It is laid out from the downstream line's end point at the default length and
    ''' bearing.
    ''' </summary>
    Private Sub ButLinesAdd_Click(sender As Object, e As RoutedEventArgs) Handles ButLinesAdd.Click

        ' A TIN surface needs an existing Line to start from
        If (SurfaceON Or SurfaceONEx) And LastLineNo = 0 Then
            Msg = "There must be at least one existing Line to use this feature when TIN Surface is being used."
            MessageBox.Show(Msg, "Add New Line", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' Check if selected Line is Diversion
        If DivExist Then
            For CursorX = 1 To LastLineNo
                If IsDiversion(CursorX) And LineNo = DivMateLine(CursorX) Then
                    Msg = "Cannot add Line(s) to a Diversion Line. Select Line " + CursorX.ToString + " and try again."
                    MessageBox.Show(Msg, "Add New Line", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
            Next CursorX
        End If

        ' Check number of Lines
        If LastLineNo >= Max Then
            If Not My.Settings.IsReg Then
                Msg = "Trial verison is limited to " + Max.ToString + " Lines"
            Else
                Msg = "Number of Lines cannot exceed  " + Format(Max, "##0")
            End If
            MessageBox.Show(Msg, "Add New Line", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub

        Else

            ' The undo snapshot is taken before any array changes, so undo returns to the state
            ' before the add. Redo is disabled because a new action starts a new chain, and both
            ' tooltips are stored in the urIndex slot.
            SaveUndo()
            ButRedo.IsEnabled() = False
            ButUndo.ToolTip = "Undo Add Line(s)"
            ButRedo.ToolTip = "Redo Add Line(s)"
            undoToolTip(urIndex) = CStr(ButUndo.ToolTip)
            redoToolTip(urIndex) = CStr(ButRedo.ToolTip)

            ButUndo.IsEnabled() = True

            ResultsAreCurrent = False
            LastLineNo = LastLineNo + 1

            CursorX = LineNo
            LineNo = LastLineNo

            If CursorX > 0 Then
                DnsLn(LineNo) = CursorX
            Else
                DnsLn(LineNo) = LineNo - 1
            End If

            ReachLengths(LineNo) = DefaultLineLen
            Ang(LineNo) = 0.0# ' True angle
            Bearing(LineNo) = Bearing(DnsLn(LineNo))

            ' The first line is centred in the drawing extents. With xMin 0, xMax 1000 and length
            ' 100, it starts at X 450. Every later line starts at the downstream line's end point,
            ' so the pipes join end to start.
            If LastLineNo = 1 Then
                ReachStartXs(LineNo) = xMin + (xMax - xMin) * 0.5 - ReachLengths(LineNo) * 0.5
                YcrdD(LineNo) = yMin + (yMax - yMin) * 0.5
            Else
                ReachStartXs(LineNo) = ReachEndXs(DnsLn(LineNo))
                YcrdD(LineNo) = Ycrd(DnsLn(LineNo))
            End If

            ' The bearing is converted from degrees to radians. The sine term is negated, so at
            ' bearing 90 and length 100 the end has the same X as the start and a Y that is 100
            ' smaller.
            ReachEndXs(LineNo) = ReachStartXs(LineNo) + ReachLengths(LineNo) * Math.Cos(Bearing(LineNo) * Math.PI / 180)
            Ycrd(LineNo) = YcrdD(LineNo) + ReachLengths(LineNo) * Math.Sin(Bearing(LineNo) * Math.PI / 180) * -1

            ' Line and inlet defaults must be in place before RefreshPlan draws the new line.
            SetLineDefaults(LastLineNo)
            SetInletDefaults(LastLineNo)
            RefreshPlan()

            ' LineNo is set again after the redraw so that the ground sampling, selection and
            ' grids below all use the new line.
            LineNo = LastLineNo

            ' The ground profile is sampled from whichever TIN surface is on, now that the line's
            ' end points are fixed.
            If SurfaceON Then GetGroundProfPts(LineNo)
            If SurfaceONEx Then GetGroundProfPtsEx(LineNo)

            SelSet(1) = LineNo
            RefreshPlanEditing()

            UpdateLinesInputGrid()
            UpdateResultsGrids()

            ' Profile editing state is cleared so DrawProfile starts without leftover edits or
            ' tick settings.
            IsEditingProfile = False
            LeaderLabEdited = False
            YTicks = 0

            DrawProfile()

            IsEditingSurface = False
            DrawSurface()

            StatusBarNoLines.Text = "Total Lines = " + Format(LastLineNo, "##0")
            StatusBarDx.Text = ""
            StatusBarDy.Text = ""
            DrArea.Text = ""

        End If
    End Sub
    ''' <summary>
    ''' Deletes the current line after confirmation. When other lines connect to it, the user
    ''' chooses whether to reconnect the system; otherwise BridgeIt stays True. The choice is passed
    ''' to DeleteLine.
    ''' </summary>
    Private Sub ButLinesDel_Click(sender As Object, e As RoutedEventArgs) Handles ButLinesDel.Click
        Dim Answer As Object
        Dim BridgeIt As Boolean = False

        If LineNo <= 0 Then Exit Sub

        Msg = "Delete Line " + Format(LineNo, "##0") + "?"
        Answer = MessageBox.Show(Msg, "Delete Line", MessageBoxButton.YesNo, MessageBoxImage.Question)

        ' Only No stops here; Yes, or any other result, goes on to delete.
        Select Case Answer
            Case MessageBoxResult.No
                Exit Sub
            Case MessageBoxResult.Yes
        End Select

        If AnyConnectingLines(LineNo) Then
            Msg = "Reconnect the system?"
            Answer = MessageBox.Show(Msg, "Delete Line", MessageBoxButton.YesNo, MessageBoxImage.Question)

            Select Case Answer
                Case MessageBoxResult.Yes
                    BridgeIt = True
                Case MessageBoxResult.No
                    BridgeIt = False
            End Select
        Else
            BridgeIt = True
        End If

        ' The undo state is saved only after both questions, so declining leaves the undo history
        ' unchanged.
        SaveUndo()
        ButRedo.IsEnabled() = False
        ButUndo.IsEnabled() = True ' Save Current State

        ButUndo.ToolTip = "Undo Delete Line"
        ButRedo.ToolTip = "Redo Delete Line"
        undoToolTip(urIndex) = CStr(ButUndo.ToolTip)
        redoToolTip(urIndex) = CStr(ButRedo.ToolTip)

        DeleteLine(LineNo, BridgeIt)
        ' The TIN ground data is refreshed for whichever surface is on, after the line is gone.
        If SurfaceON Then UpdateTINGround()
        If SurfaceONEx Then UpdateTINGroundEx()

        ResultsAreCurrent = False

        RefreshPlan()
        INeedSaved.ProjectFile = True

    End Sub

    ''' <summary>
    ''' Clicking a results row makes that row's line current. Nothing happens while a multi-line
    ''' selection exists with a current line, or while Ctrl or Shift is held for extended selection.
    ''' </summary>
    Private Sub ResultsGrid_SelectionChanged(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles ResultsGrid.SelectionChanged
        If (SelSet(2) > 0 And LineNo > 0) Then
            Exit Sub
        End If

        If My.Computer.Keyboard.CtrlKeyDown Or My.Computer.Keyboard.ShiftKeyDown Then
            Exit Sub
        End If

        ' The grid row is offset by one, so only grid rows 2 to LastLineNo+1 act. Clicking grid
        ' row 3 gives RowIndex 2 and reads the line number from column 0 of row 3; Val gives 0 for
        ' text that is not a number.
        Dim RowIndex As Integer = ResultsGrid.Selection.Row - 1

        If RowIndex > 0 And RowIndex <= LastLineNo Then

            LineNo = Val(ResultsGrid(RowIndex + 1, 0))
            CanvasSelectorMU(False)
            UpdateLinesInputGrid()
            DragSelector = False
        End If

    End Sub

    '  Main Ribbon
    '  ---------------------------------------------------------------
    Private Sub butHelp_Click(sender As Object, e As RoutedEventArgs) Handles butHelp.Click
        GetHelp()
    End Sub

    ''' <summary>
    ''' Switching to metric only acts when the project is currently English. Cancel puts the radio
    ''' buttons back; GoMetric is still False when RadEnglish is checked, so RadEnglish_Checked does
    ''' nothing.
    ''' </summary>
    Private Sub RadMetric_Checked(sender As Object, e As RoutedEventArgs) Handles RadMetric.Checked
        Dim DResult As Object

        If Not GoMetric Then
            Msg = "Changing system units will automatically start a new project."
            DResult = MessageBox.Show(Msg, "Change System Units", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation)
            If DResult = MessageBoxResult.Cancel Then
                RadMetric.IsChecked = False
                RadEnglish.IsChecked = True
                GoMetric = False
            Else
                ' The setting is stored before the units are initialised. The IDF path is cleared
                ' so the new project loads the default IDF curves that the message announces.
                GoMetric = True
                My.Settings.SettingGoMetric = GoMetric
                InitializeUnits()
                My.Settings.IDFFilePathSetting = ""
                NewProject()
                Initialize()
                ResetPipeDesignSettings() ' Must come before SetUnitsLabels
                ResetInletSettings() ' Must come before SetUnitsLabels
                SetUnitsLabels()
                Msg = "Default IDF Curves have been loaded."
                MessageBox.Show(Msg, "Startup", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        End If
    End Sub
    ''' <summary>
    ''' This mirrors the metric handler. On cancel, GoMetric is still True when RadMetric is
    ''' rechecked, so the Not GoMetric test in RadMetric_Checked stops it from acting.
    ''' </summary>
    Private Sub RadEnglish_Checked(sender As Object, e As RoutedEventArgs) Handles RadEnglish.Checked
        Dim DResult As Object

        If GoMetric Then
            Msg = "Changing system units will automatically start a new project."
            DResult = MessageBox.Show(Msg, "Change System Units", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation)

            If DResult = MessageBoxResult.Cancel Then
                RadMetric.IsChecked = True
                RadEnglish.IsChecked = False
                GoMetric = True
            Else
                GoMetric = False
                My.Settings.SettingGoMetric = GoMetric
                InitializeUnits()
                My.Settings.IDFFilePathSetting = ""
                NewProject()
                Initialize()
                ResetPipeDesignSettings() ' Must come before SetUnitsLabels
                ResetInletSettings() ' Must come before SetUnitsLabels
                SetUnitsLabels()
                Msg = "Default IDF Curves have been loaded."
                MessageBox.Show(Msg, "Startup", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Pipe-material choices are skipped while ImLoading is set. Only the visible tab is redrawn,
    ''' and the stored colour code is 0 for concrete, 1 for metal and 2 for HDPE.
    ''' </summary>
    Private Sub RadMetal_Checked(sender As Object, e As RoutedEventArgs) Handles RadMetal.Checked
        If ImLoading Then Exit Sub
        LineBrush = MetalBrush
        LineBrushArchProf = MetalBrushArch
        NewLineColor.Color = MetalDarkColor1.Color
        If PlanTab.IsSelected Then
            RefreshPlan()
        ElseIf ProfileTab.IsSelected Then
            DrawProfile()
        ElseIf SurfaceTab.IsSelected Then
            DrawSurface()
        End If
        My.Settings.SettingPipeColor = 1
    End Sub
    Private Sub RadConcrete_Checked(sender As Object, e As RoutedEventArgs) Handles RadConcrete.Checked
        If ImLoading Then Exit Sub
        LineBrush = ConcreteBrush
        LineBrushArchProf = ConcreteBrushArch
        NewLineColor.Color = DarkColorGS1.Color
        If PlanTab.IsSelected Then
            RefreshPlan()    ' update geometry
        ElseIf ProfileTab.IsSelected Then
            DrawProfile() ' update geometry
        ElseIf SurfaceTab.IsSelected Then
            DrawSurface() ' update geometry
        End If

        My.Settings.SettingPipeColor = 0
    End Sub
    Private Sub RadHDPE_Checked(sender As Object, e As RoutedEventArgs) Handles RadHDPE.Checked
        If ImLoading Then Exit Sub
        LineBrush = HDPEBrush
        LineBrushArchProf = HDPEBrushArch
        NewLineColor.Color = HDPEDarkColor1.Color
        If PlanTab.IsSelected Then
            RefreshPlan()    ' update geometry
        ElseIf ProfileTab.IsSelected Then
            DrawProfile() ' update geometry
        ElseIf SurfaceTab.IsSelected Then
            DrawSurface() ' update geometry
        End If

        My.Settings.SettingPipeColor = 2
    End Sub

    ''' <summary>
    ''' The background dialog opens only without a DXF background. Whatever the dialog result, the
    ''' map extents are then copied into the drawing extents, and SetDx is the width between them.
    ''' </summary>
    Private Sub MenuSetScreen_Click(sender As Object, e As RoutedEventArgs) Handles MenuSetScreen.Click

        If DXFBackOn = False Then

            Dim MyModal As New Background
            MyModal.ShowDialog()
            xMax = MapxMax
            xMin = MapxMin
            yMin = MapyMin
            yMax = MapyMax
            SetDx = MapxMax - MapxMin
            RefreshPlan()

        End If

    End Sub
    Private Sub MenuBackIn_Click(sender As Object, e As RoutedEventArgs) Handles MenuBackIn.Click
        OpenBgDialog()
    End Sub
    Private Sub MenuBackClear_Click(sender As Object, e As RoutedEventArgs) Handles MenuBackClear.Click
        ClearBackground()
        ' The extents are recomputed from the TIN when SurfaceON is set, otherwise from the
        ' drawing.
        If SurfaceON Then DrawingExtentsTIN() Else DrawingExtents()
        RefreshPlan() ' Have to refresh screen

    End Sub
    Private Sub MenuBMPModelOut_Click(sender As Object, e As RoutedEventArgs) Handles MenuBMPModelOut.Click
        SaveChart("Plan")
    End Sub
    ''' <summary>
    ''' An unregistered user first sees the registration dialog, and saving goes on only if the
    ''' setting reads registered afterwards. Chartname picks the canvas: Plan is Canvas1, Surface is
    ''' Canvas3 and Profile is Canvas2. Any other name saves nothing after the file dialog closes.
    ''' </summary>
    Public Sub SaveChart(Chartname As String)
        Dim MyModal As Register = Nothing
        If Not My.Settings.IsReg Then
            MyModal = New Register
            MyModal.ShowDialog()
        End If

        If My.Settings.IsReg Then
            Dim SaveFileDialog1 As New SaveFileDialog()
            SaveFileDialog1.Filter = "Jpeg files (*.jpg)|*.jpg|Bmp files (*.bmp)|*.bmp|Png files (*.png)|*.png"

            If SaveFileDialog1.ShowDialog() = True Then

                Select Case Chartname
                    Case "Plan"
                        Dim rtbCanvas1 As RenderTargetBitmap
                        ' At 96 dpi one pixel equals one device-independent unit, so the image
                        ' matches the canvas's ActualWidth and ActualHeight, which CInt rounds.
                        rtbCanvas1 = New RenderTargetBitmap(CInt(Canvas1.ActualWidth), CInt(Canvas1.ActualHeight), 96.0, 96.0, System.Windows.Media.PixelFormats.Pbgra32)
                        rtbCanvas1.Render(Canvas1)

                        ' FileMode.Create replaces an existing file. The encoder comes from the
                        ' file name's extension, not from the filter the user picked.
                        Dim os1 As New FileStream(SaveFileDialog1.FileName, FileMode.Create)
                        Dim p As BitmapEncoder = ChartEncoder(SaveFileDialog1.FileName)
                        p.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(rtbCanvas1))
                        p.Save(os1)
                        os1.Close()

                    Case "Surface"
                        Dim rtbCanvas As New RenderTargetBitmap(CInt(Canvas3.ActualWidth), CInt(Canvas3.ActualHeight), 96.0, 96.0, System.Windows.Media.PixelFormats.Pbgra32)
                        rtbCanvas.Render(Canvas3)

                        Dim os2 As New FileStream(SaveFileDialog1.FileName, FileMode.Create)
                        Dim p As BitmapEncoder = ChartEncoder(SaveFileDialog1.FileName)
                        p.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(rtbCanvas))
                        p.Save(os2)
                        os2.Close()

                    Case "Profile"
                        Dim rtbCanvas3 As New RenderTargetBitmap(CInt(Canvas2.ActualWidth), CInt(Canvas2.ActualHeight), 96.0, 96.0, System.Windows.Media.PixelFormats.Pbgra32)
                        rtbCanvas3.Render(Canvas2)

                        Dim os3 As New FileStream(SaveFileDialog1.FileName, FileMode.Create)
                        Dim p As BitmapEncoder = ChartEncoder(SaveFileDialog1.FileName)
                        p.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(rtbCanvas3))
                        p.Save(os3)
                        os3.Close()
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' The extension is lowercased first, so "Plan.PNG" gets the PNG encoder, while a missing or
    ''' unknown extension falls back to BMP.
    ''' </summary>
    Private Function ChartEncoder(FileName As String) As BitmapEncoder
        Select Case Path.GetExtension(FileName).ToLowerInvariant()
            Case ".jpg", ".jpeg"
                Return New JpegBitmapEncoder()
            Case ".png"
                Return New PngBitmapEncoder()
            Case Else
                Return New BmpBitmapEncoder()
        End Select
    End Function
    Private Sub BtnSurfaceOut_Click(sender As Object, e As RoutedEventArgs) Handles BtnSurfaceOut.Click
        SaveChart("Surface")
    End Sub
    Private Sub BtnProfOut_Click(sender As Object, e As RoutedEventArgs) Handles BtnProfOut.Click
        ' Profile DXF export is offered only while the profile is not reversed; the output options
        ' come from the button's context menu.
        MenuProfDXF.IsEnabled = Not ProfReversed ' disable if profile is reversed
        BtnProfOut.ContextMenu.IsOpen = True ' open the context menu to choose option

    End Sub

    '  Profile Design Inventory Editing controls
    ' ----------------------------------------------------------------------------------
    Private Sub ButIDn_Click(sender As Object, e As RoutedEventArgs) Handles ButIDn.Click
        ' A reversed profile swaps display direction, so this button walks upstream instead.
        If ProfReversed Then
            GoUpstream()
        Else
            GoDownstream()
        End If

    End Sub
    Private Sub ButIUp_Click(sender As Object, e As RoutedEventArgs) Handles ButIUp.Click
        If ProfReversed Then
            GoDownstream()
        Else
            GoUpstream()
        End If

    End Sub
    Private Sub GoDownstream()
        Dim KIndex As Integer

        If LastLineNo = 0 Then Exit Sub
        If LineNo = 1 Then Exit Sub


        If NLines = 1 Then
            KIndex = SelSet(1)
            If DnsLn(SelSet(1)) > 0 Then
                SelSet(1) = DnsLn(SelSet(1))
                LineNo = SelSet(1)

                UpdateLinesInputGrid()
                UpdateResultsGrids()

                IsEditingProfile = False
                LeaderLabEdited = False
                YTicks = 0
                ElevChange = 0
                DrawProfile()
                IsEditingSurface = False
                StatusBarNoLines.Text = "Line No. = " + Format(LineNo, "##0")
                ' UndoISave copies the elevations on arrival at each line, so Revert returns to
                ' the state the user found here.
                UndoISave()

            ElseIf DnsLn(SelSet(1)) = 0 And SelSet(1) > 1 Then
                SelSet(1) = SelSet(1) - 1
                LineNo = SelSet(1)
                UpdateLinesInputGrid()
                UpdateResultsGrids()

                IsEditingProfile = False
                LeaderLabEdited = False
                YTicks = 0
                ElevChange = 0
                DrawProfile()
                IsEditingSurface = False
                StatusBarNoLines.Text = "Line No. = " + Format(LineNo, "##0")
                UndoISave()

            End If

        Else

            ' With several lines selected, the first entry of SelSet is the end of the path, so
            ' the user hears a beep and the current line stays.
            If SelSet(1) = LineNo And NLines > 1 Then
                Beep()
                Exit Sub
            End If

            ' For example, with SelSet holding 2, 5, 9 and LineNo 5, the current line becomes 2.
            For CursorX = 1 To MaxSelections
                If SelSet(CursorX) = LineNo And CursorX > 1 Then
                    LineNo = SelSet(CursorX - 1)
                    Exit For
                End If
            Next CursorX

            ElevChange = 0
            DrawProfile()
            IsEditingSurface = False
            StatusBarNoLines.Text = "Line No. = " + Format(LineNo, "##0")
            UpdateResultsInputGrid()
            UndoISave()

        End If

        HighlightDrainageArea(LineNo)

    End Sub
    Private Sub GoUpstream()
        Dim KIndex As Integer

        If LineNo = LastLineNo And NLines = 1 Then Exit Sub
        If LastLineNo = 0 Then Exit Sub

        If NLines = 1 Then
            KIndex = SelSet(1)
            For CursorX = SelSet(1) + 1 To LastLineNo
                If DnsLn(CursorX) = SelSet(1) Then
                    SelSet(1) = CursorX
                    LineNo = SelSet(1)

                    UpdateLinesInputGrid()
                    UpdateResultsGrids()

                    IsEditingProfile = False
                    LeaderLabEdited = False
                    YTicks = 0
                    ElevChange = 0
                    DrawProfile()
                    IsEditingSurface = False
                    StatusBarNoLines.Text = "Line No. = " + Format(LineNo, "##0")
                    UndoISave()

                    Exit For
                End If
            Next CursorX

            If SelSet(1) < LastLineNo And SelSet(1) = KIndex Then
                SelSet(1) = SelSet(1) + 1
                LineNo = SelSet(1)

                UpdateLinesInputGrid()
                UpdateResultsGrids()

                IsEditingProfile = False
                LeaderLabEdited = False
                YTicks = 0
                ElevChange = 0
                DrawProfile()
                IsEditingSurface = False
                StatusBarNoLines.Text = "Line No. = " + Format(LineNo, "##0")
                UndoISave()

            End If

        Else

            ' The next SelSet entry is taken only if its number is larger. With SelSet 2, 5, 9 and
            ' LineNo 5 it moves to 9; at 9 an empty next entry (0) leaves the line unchanged.
            For CursorX = 1 To MaxSelections - 1
                If SelSet(CursorX) = LineNo And (SelSet(CursorX + 1) > LineNo) Then
                    LineNo = SelSet(CursorX + 1)
                    Exit For
                End If
            Next CursorX

            ElevChange = 0 ' zero changes so that no profile profile effect will take place
            DrawProfile()
            IsEditingSurface = False
            StatusBarNoLines.Text = "Line No. = " + Format(LineNo, "##0")
            UpdateResultsInputGrid()
            UndoISave()

        End If

        HighlightDrainageArea(LineNo)

    End Sub
    ''' <summary>
    ''' ReDim discards the previous backups and sizes each array 0 to LastLineNo. It then copies the
    ''' inverts, ground elevations, line type, rise, span and node count of every line.
    ''' </summary>
    Private Sub UndoISave()
        Dim I As Integer

        ReDim InvUBak(LastLineNo), InvDBak(LastLineNo), GeDBak(LastLineNo), GeBak(LastLineNo), LTypeBak(LastLineNo), PRiseBak(LastLineNo), PSpanBak(LastLineNo), NbBak(LastLineNo)

        For I = 1 To LastLineNo

            InvUBak(I) = InvU(I)
            InvDBak(I) = InvD(I)
            GeDBak(I) = GroundElevationDown(I)
            GeBak(I) = EndElevations(I)
            LTypeBak(I) = LType(I)
            PRiseBak(I) = PRise(I)
            PSpanBak(I) = PSpan(I)
            NbBak(I) = BaseNodeCount(I)

        Next
    End Sub
    ''' <summary>
    ''' Restores every line from the UndoISave backups, which therefore must have been taken since
    ''' the line count last grew. The slope is rebuilt from the inverts: 101.0 and 100.0 over a 50
    ''' length give 0.02.
    ''' </summary>
    Private Sub ButIRevert_Click(sender As Object, e As RoutedEventArgs) Handles ButIRevert.Click
        Dim I As Integer

        If LastLineNo = 0 Then
            ButIRevert.IsEnabled = False
            Exit Sub
        End If

        For I = 1 To LastLineNo
            InvU(I) = InvUBak(I)
            InvD(I) = InvDBak(I)
            SLInv(I) = (InvU(I) - InvD(I)) / ReachLengths(I)
            PRise(I) = PRiseBak(I)
            PSpan(I) = PSpanBak(I)
            LType(I) = LTypeBak(I)
            GroundElevationDown(I) = GeDBak(I)
            EndElevations(I) = GeBak(I)
            BaseNodeCount(I) = NbBak(I)
        Next
        RefreshPlanEditing()

        UpdateLinesInputGrid()
        UpdateResultsGrids()
        ResultsAreCurrent = False

        ' With auto-run checked, capacity option 1 is chosen and the network is recomputed;
        ' otherwise only the grid and profile are redrawn.
        If CheckIAutoRun.IsChecked Then
            Cap = 1
            CAP1Rad.IsChecked = True
            GoCompute()
        Else
            UpdateLinesInputGrid()
            DrawProfile()
        End If
        StatusBarNoLines.Text = "Line No. = " + Format(LineNo, "##0")

        ButIRevert.IsEnabled = False

    End Sub
    ''' <summary>
    ''' Finds the upstream line the same way GoUpstream does, but without falling back to the next
    ''' line number, and beeps if there is none. It then lowers or raises this line's upstream
    ''' invert to meet that line's downstream invert, or its crown.
    ''' </summary>
    Private Sub ButIAlighUp_Click(sender As Object, e As RoutedEventArgs) Handles ButIAlighUp.Click
        Dim UpStreamLine As Integer
        Dim UsInvD As Single

        If LastLineNo = 0 Then
            ButIRevert.IsEnabled = False
            Exit Sub
        End If

        ButIRevert.IsEnabled = True

        If NLines = 1 Then
            UpStreamLine = 0

            For CursorX = SelSet(1) + 1 To LastLineNo
                If DnsLn(CursorX) = SelSet(1) Then
                    UpStreamLine = CursorX
                    Exit For
                End If
            Next CursorX

        Else

            UpStreamLine = 0
            For CursorX = 1 To MaxSelections - 1
                If SelSet(CursorX) = LineNo And (SelSet(CursorX + 1) > LineNo) Then
                    UpStreamLine = SelSet(CursorX + 1)
                    Exit For
                End If
            Next CursorX

        End If

        If UpStreamLine = 0 Then
            Beep()
            Exit Sub
        End If

        UsInvD = InvD(UpStreamLine)

        ' Example matching inverts: InvU 100.0, UsInvD 100.5, equal rises and ElevDrop 0.1 give
        ' ElevChange -0.4, so InvU becomes 100.4, which is 0.1 below the upstream invert. Matching
        ' crowns with rises 2.0 and 1.5 gives 100 + 2 - 100.5 - 1.5 = 0, so InvU stays.
        If MatchCrownsRad.IsChecked Then
            ElevChange = InvU(LineNo) + PRise(LineNo) - UsInvD - PRise(UpStreamLine)
        Else
            ElevChange = InvU(LineNo) - UsInvD
        End If
        If PRise(LineNo) = PRise(UpStreamLine) Then ElevChange = ElevChange + ElevDrop

        InvU(LineNo) = InvU(LineNo) - ElevChange
        ' ElevChange is then redefined as the net shift from the UndoISave backup rather than the
        ' change made in this step.
        ElevChange = InvU(LineNo) - InvUBak(LineNo)
        ResultsAreCurrent = False

        SLInv(LineNo) = (InvU(LineNo) - InvD(LineNo)) / ReachLengths(LineNo)

        If CheckIAutoRun.IsChecked Then
            Cap = 1
            CAP1Rad.IsChecked = True
            GoCompute()
        Else
            UpdateLinesInputGrid()
            DrawProfile()
        End If

    End Sub
    ''' <summary>
    ''' Moves this line's downstream invert to meet the upstream invert of its downstream line, and
    ''' beeps at an outfall. With equal rises ElevDrop is subtracted: InvD 99.8, DsInvU 100.0 and
    ''' drop 0.1 give ElevChange -0.3, so InvD becomes 100.1.
    ''' </summary>
    Private Sub ButIAlignDn_Click(sender As Object, e As RoutedEventArgs) Handles ButIAlignDn.Click
        Dim DsInvU As Single

        If LastLineNo = 0 Then
            ButIRevert.IsEnabled = False
            Exit Sub
        End If

        ButIRevert.IsEnabled = True

        If DnsLn(LineNo) > 0 Then

            DsInvU = InvU(DnsLn(LineNo))

            If MatchCrownsRad.IsChecked Then
                ElevChange = InvD(LineNo) + PRise(LineNo) - DsInvU - PRise(DnsLn(LineNo))
            Else
                ElevChange = InvD(LineNo) - DsInvU
            End If

            If PRise(LineNo) = PRise(DnsLn(LineNo)) Then ElevChange = ElevChange - ElevDrop

            InvD(LineNo) = InvD(LineNo) - ElevChange
            SLInv(LineNo) = (InvU(LineNo) - InvD(LineNo)) / ReachLengths(LineNo)
            ' As in the align-up handler, ElevChange ends as the net shift from the UndoISave
            ' backup.
            ElevChange = InvD(LineNo) - InvDBak(LineNo)
            ResultsAreCurrent = False

            If CheckIAutoRun.IsChecked Then
                Cap = 1
                CAP1Rad.IsChecked = True
                GoCompute()
            Else
                UpdateLinesInputGrid()
                ResultsAreCurrent = False
                DrawProfile()
            End If

        Else
            Beep()
        End If

    End Sub

End Class
