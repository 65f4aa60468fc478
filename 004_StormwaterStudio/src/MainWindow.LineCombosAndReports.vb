' Edit and report handlers for the main window's line and inlet input combos, undo and redo, and
' report printing. Each combo-closing handler takes one undo snapshot per editing session
' (StillGridEditing), writes the chosen value into the per-line arrays for every selected line,
' adjusts the input grid rows, and redraws whichever view tab is showing. Report printing first
' snapshots the active canvas into an image where needed. It then raises one Report flag, shows a
' modal CompositeReportWindow and clears that flag, so a flag is true only while its window is
' open. GetPrintPlanRect must run before the plan crop, because it fills CurrentX, CurrentY, EndX
' and EndY.
Imports C1.WPF
Imports C1.WPF.Excel
Imports C1.C1Excel
Imports System.Windows.Annotations.Storage
Imports System.Data
Imports System.Printing
Imports System.Security.Cryptography
Imports System.Windows.Media
Imports System.Windows.Media.Imaging


Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub InlLoccmb_DropDownClosed(sender As Object, e As EventArgs) Handles InlLoccmb.DropDownClosed

        ' Only the first edit of a session saves an undo state and resets redo. StillGridEditing
        ' then stays True, so further edits fold into that same undo step until something else
        ' clears the flag. The tooltips are stored at urIndex so ButUndo_Click can restore them.
        If StillGridEditing = False Then
            SaveUndo()
            ButRedo.IsEnabled = False
            ButUndo.IsEnabled = True
            ButUndo.ToolTip = "Undo Line Edit"
            ButRedo.ToolTip = "Redo Line Edit"
            undoToolTip(urIndex) = ButUndo.ToolTip
            redoToolTip(urIndex) = ButRedo.ToolTip
            StillGridEditing = True
        End If

        ' Any input change makes the last computed results stale.
        ResultsAreCurrent = False

        ' Applies the choice to every selected line. SelSet entries of 0 are empty slots and are
        ' skipped.
        For CursorX = 1 To MaxSelections
            If SelSet(CursorX) > 0 Then
                InlSag(SelSet(CursorX)) = InlLoccmb.SelectedIndex
            End If
        Next CursorX
        ' The grid is only reshaped when SelSet(2) is empty, meaning at most one line is selected,
        ' because the grid shows a single line's values.
        If SelSet(2) = 0 Then
            Select Case InlLoccmb.SelectedIndex
                ' Index 0 shows rows 18 and 19, with row 18 filled from InGs, hides row 8 and
                ' allows a bypass target. Index 1 does the reverse.
                Case 0
                    InletBypassComboBox.IsEnabled = True
                    InletsInputGrid.Rows(8).Visible = False
                    InletsInputGrid.Item(18, 0) = Format(InGs(LineNo), UnitFormat)
                    InletsInputGrid.Rows(18).Visible = True
                    InletsInputGrid.Rows(19).Visible = True
                Case 1
                    ' Index 1 forces InGs to zero and blanks its row with "n/a", so a stale value
                    ' is not carried along.
                    InGs(LineNo) = 0.0
                    InletsInputGrid.Rows(8).Visible = True
                    InletsInputGrid.Rows(18).Visible = False
                    InletsInputGrid.Item(18, 0) = "n/a"
                    InletsInputGrid.Rows(19).Visible = False
                    InletBypassComboBox.IsEnabled = False
                    ' Moves focus to the next row to fill, chosen by Inltype: row 5 for types 1
                    ' and 3, row 8 for types 2 and 5. Any other type leaves the selection where it
                    ' is.
                    Select Case Inltype(LineNo)
                        Case 1, 3 ' single
                            Me.InletsInputGrid.Select(5, 0)
                        Case 2, 5 ' continuous
                            Me.InletsInputGrid.Select(8, 0)
                    End Select
            End Select
        End If
        ' The plan is redrawn only when it shows surface or gutter lines. GridEditing is raised
        ' around RefreshPlan and lowered again afterwards.
        If ShowSurface Or MenuGutterLines.IsChecked Then
            GridEditing = True
            RefreshPlan()
            GridEditing = False
        End If
        If SurfaceTab.IsSelected Then
            IsEditingSurface = False
            DrawSurface()
        End If
        If ProfileTab.IsSelected Then
            IsEditingProfile = False
            ' YTicks is reset before DrawProfile, here and in the other handlers.
            YTicks = 0
            DrawProfile()
        End If
        If ResultsTab.IsSelected Then
            UpdateResultsGrids()
        End If
    End Sub
    Private Sub LineTypeSelector_DropDownClosed(sender As Object, e As EventArgs) Handles LineTypeSelector.DropDownClosed
        Dim I As Integer
        Dim OldLT As Integer
        ' The old type is kept so that, after the loop, the code can tell whether the line moved
        ' into or out of type 3.
        OldLT = LType(LineNo)
        ResultsAreCurrent = False

        If StillGridEditing = False Then
            SaveUndo()
            ButRedo.IsEnabled = False
            ButUndo.IsEnabled = True
            ButUndo.ToolTip = "Undo Line Edit"
            ButRedo.ToolTip = "Redo Line Edit"
            undoToolTip(urIndex) = ButUndo.ToolTip
            redoToolTip(urIndex) = ButRedo.ToolTip
            StillGridEditing = True
        End If

        LType(LineNo) = LineTypeSelector.SelectedIndex
        I = 10
        SetLineHelpImage(I)

        For CursorX = 1 To MaxSelections
            If SelSet(CursorX) > 0 Then
                LType(SelSet(CursorX)) = LineTypeSelector.SelectedIndex
                ' Each selected line relabels rows 11 and 12 for its new type. Val of placeholder
                ' text such as "Required" or "Design" is 0, so a placeholder is written only where
                ' no number has been entered.
                Select Case LType(SelSet(CursorX))

                    'Line Type Conditions
                    Case 0

                        ' Circular Pipe Rise
                        PSpan(SelSet(CursorX)) = PRise(SelSet(CursorX))
                        ' For type 0, span is copied from rise and the span row is hidden, so a
                        ' single diameter value drives both. A rise of 0 or less shows "Design" in
                        ' both rows.
                        LinesInputGrid.RowHeaders(I + 1, 0) = "Diameter (" & UnitIn & ") "
                        LinesInputGrid.Rows(I + 2).Visible = False
                        If PRise(SelSet(CursorX)) > 0 Then
                            LinesInputGrid.Item(I + 1, 0) = Format(PRise(SelSet(CursorX)) * InchesPerFt, "##0")
                            LinesInputGrid.Item(I + 2, 0) = Format(PSpan(SelSet(CursorX)) * InchesPerFt, "##0")
                        Else
                            LinesInputGrid.Item(I + 1, 0) = "Design"
                            LinesInputGrid.Item(I + 2, 0) = "Design"
                        End If

                    Case 1 'Box Culvert and Pipe Arch Rise & Span
                        LinesInputGrid.RowHeaders(I + 1, 0) = "Line Rise (" & UnitIn & ") "
                        LinesInputGrid.Rows(I + 2).Visible = True
                        If Val(LinesInputGrid.Item(I + 1, 0)) = 0 Then
                            LinesInputGrid.Item(I + 1, 0) = "Required"
                        End If
                        If Val(LinesInputGrid.Item(I + 2, 0)) = 0 Then
                            LinesInputGrid.Item(I + 2, 0) = "Design"
                        End If

                    Case 2 'Flat Top Arch
                        LinesInputGrid.RowHeaders(I + 1, 0) = "Line Rise (" & UnitIn & ") "
                        LinesInputGrid.Rows(I + 2).Visible = True
                        If Val(LinesInputGrid.Item(I + 1, 0)) = 0 Then
                            LinesInputGrid.Item(I + 1, 0) = "Required"
                        End If
                        If Val(LinesInputGrid.Item(I + 2, 0)) = 0 Then
                            LinesInputGrid.Item(I + 2, 0) = "Required"
                        End If

                    Case 4 'Curve Box Culvert
                        LinesInputGrid.RowHeaders(I + 1, 0) = "Line Rise (" & UnitIn & ") "
                        LinesInputGrid.Rows(I + 2).Visible = True
                        If Val(LinesInputGrid.Item(I + 1, 0)) = 0 Then
                            LinesInputGrid.Item(I + 1, 0) = "Required"
                        End If
                        If Val(LinesInputGrid.Item(I + 2, 0)) = 0 Then
                            LinesInputGrid.Item(I + 2, 0) = "Required"
                        End If

                    ' Type 3 leaves the grid rows untouched here. Its layout comes from the full
                    ' rebuild below.
                    Case 3 'Custom Shape
                End Select
            End If
        Next CursorX
        ' Pairs with DropDownOpened, which sets EditingSection to True while the list is open.
        EditingSection = False
        If SelSet(2) = 0 Then
            ' The whole lines grid is rebuilt only for a single selection that crosses the type 3
            ' boundary. One case is a change from type 3 to 0, 1, 2 or 4; the other is a change
            ' from any other type to 3. Changes among 0, 1, 2 and 4 only relabel rows 11 and 12.
            If (OldLT = 3 And (LType(LineNo) <= 2 Or LType(LineNo) = 4)) Or (OldLT <> 3 And LType(LineNo) = 3) Then
                If OldLT <> 3 Then
                    ' On entering type 3, InSx for the line is set to 1.0.
                    InSx(LineNo) = 1.0
                End If
                UpdateLinesInputGrid()
                If PlanTab.IsSelected Then
                    GridEditing = True
                    RefreshPlan()
                    GridEditing = False
                End If
            End If
        End If

        ' Focus is left on the rise or diameter row, ready for input.
        LinesInputGrid.Select(I + 1, 0)
        If SurfaceTab.IsSelected Then
            IsEditingSurface = False
            DrawSurface()
        End If
        If ProfileTab.IsSelected Then
            IsEditingProfile = False
            YTicks = 0
            DrawProfile()
        End If
        If ResultsTab.IsSelected Then
            UpdateResultsGrids()
        End If
    End Sub
    Private Sub LineTypeSelector_DropDownOpened(sender As Object, e As EventArgs) Handles LineTypeSelector.DropDownOpened
        EditingSection = True
        SetLineHelpImage(10)
    End Sub
    Private Sub InletBypassComboBox_DropDownClosed(sender As Object, e As EventArgs) Handles InletBypassComboBox.DropDownClosed

        ' A bypass may not point at any line's DivMateLine while that line is a diversion. The
        ' handler stops before taking an undo snapshot or changing DnInl, and the message names
        ' the diversion line found.
        If DivExist Then
            For CursorX = 1 To LastLineNo
                If IsDiversion(CursorX) And InletBypassComboBox.SelectedIndex = DivMateLine(CursorX) Then
                    Msg = "Cannot bypass to a Diversion Line. Choose Line " + CursorX.ToString + " and try again."
                    MessageBox.Show(Msg, "Bypass Inlet Number", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
            Next CursorX
        End If

        ResultsAreCurrent = False

        If StillGridEditing = False Then
            SaveUndo()
            ButRedo.IsEnabled = False
            ButUndo.IsEnabled = True
            ButUndo.ToolTip = "Undo Line Edit"
            ButRedo.ToolTip = "Redo Line Edit"
            undoToolTip(urIndex) = ButUndo.ToolTip
            redoToolTip(urIndex) = ButRedo.ToolTip
            StillGridEditing = True
        End If

        DnInl(LineNo) = InletBypassComboBox.SelectedIndex
        ' Choosing the line itself as its own bypass is replaced with DnsLn for the line. The
        ' combo is updated to show that value.
        If DnInl(LineNo) = LineNo Then
            DnInl(LineNo) = DnsLn(LineNo)
            InletBypassComboBox.SelectedIndex = DnInl(LineNo)
        End If
        If ShowSurface Or MenuGutterLines.IsChecked Then
            GridEditing = True
            RefreshPlan()
            GridEditing = False
        End If
        If SurfaceTab.IsSelected Then
            IsEditingSurface = False
            DrawSurface()
        End If
        If ProfileTab.IsSelected Then
            IsEditingProfile = False
            YTicks = 0
            DrawProfile()
        End If
        If ResultsTab.IsSelected Then
            UpdateResultsGrids()
        End If
    End Sub
    Private Sub TcComboBox_DropDownClosed(sender As Object, e As EventArgs) Handles TcComboBox.DropDownClosed
        If StillGridEditing = False Then
            SaveUndo()
            ButRedo.IsEnabled = False
            ButUndo.IsEnabled = True
            ButUndo.ToolTip = "Undo Line Edit"
            ButRedo.ToolTip = "Redo Line Edit"
            undoToolTip(urIndex) = ButUndo.ToolTip
            redoToolTip(urIndex) = ButRedo.ToolTip
            StillGridEditing = True
        End If
        ' Index 0 stores "User" and index 1 stores "TR55" in TcMethod for the current line. Any
        ' other index changes neither TcMethod nor the button.
        Select Case Me.TcComboBox.SelectedIndex
            Case 0
                TcMethod(LineNo) = "User"
                Tr55Button.IsEnabled = False
            Case 1
                TcMethod(LineNo) = "TR55"
                Tr55Button.IsEnabled = True
        End Select
        ' Row 6 is read-only exactly when the TR55 button is enabled, so a time from that dialog
        ' can't be typed over.
        RunoffInputGrid.Rows(6).IsReadOnly = Tr55Button.IsEnabled 'make input time readonly if using TR-55 method
    End Sub
    Private Sub Tr55Button_Click(sender As Object, e As RoutedEventArgs) Handles Tr55Button.Click
        Dim TR55Form As New TR55
        TR55Form.ShowDialog()
        ' The check runs after the modal dialog closes. A positive time below MinTc is raised to
        ' MinTc, for example 3.2 becomes 5 when MinTc is 5. Zero and values at or above MinTc are
        ' kept.
        If InTm(LineNo) > 0 And InTm(LineNo) < MinTc Then
            Msg = "Computed Tc is less than Minimum Tc." + vbCr + "Minimum Tc will be used."
            MessageBox.Show(Msg, "Inlet Time", MessageBoxButton.OK, MessageBoxImage.Information)
            'performing minimum Tc check 
            InTm(LineNo) = MinTc
        End If
        ' The grid shows the time to one decimal, so 12.34 appears as "12.0" in that format's
        ' rounding, that is "12.3".
        RunoffInputGrid.Item(6, 0) = Format(InTm(LineNo), "0.0")
    End Sub
    Private Sub btnPrecip_Click(sender As Object, e As RoutedEventArgs) Handles btnPrecip.Click
        Dim IDFdata As New WindowIDF()
        IDFdata.ShowDialog()
        ' After the precipitation dialog closes, Initialize runs before the return-period list is
        ' rebuilt.
        Initialize()
        SetReturnPdComboBox()
    End Sub
    Public Sub SetReturnPdComboBox()
        ' Entries are added to the category as text, and the selection is then made on the gallery
        ' by matching that text. Two entries come from IDFIndex6 and IDFIndex8 rather than fixed
        ' numbers.
        ReturnPeriodGalleryCategory.Items.Clear()
        ReturnPeriodGalleryCategory.Items.Add("None")
        ReturnPeriodGalleryCategory.Items.Add("1")
        ReturnPeriodGalleryCategory.Items.Add("2")
        ReturnPeriodGalleryCategory.Items.Add("3")
        ReturnPeriodGalleryCategory.Items.Add("5")
        ReturnPeriodGalleryCategory.Items.Add("10")
        ReturnPeriodGalleryCategory.Items.Add(IDFIndex6.ToString)
        ReturnPeriodGalleryCategory.Items.Add("50")
        ReturnPeriodGalleryCategory.Items.Add(IDFIndex8.ToString)

        ' Select Case takes the first matching case. If IDFIndex6 or IDFIndex8 equals a fixed
        ' value listed earlier, the earlier case selects the same text.
        Select Case RtnP
            Case 0
                ReturnPeriodGallery.SelectedItem = "None"
            Case 1
                ReturnPeriodGallery.SelectedItem = "1"
            Case 2
                ReturnPeriodGallery.SelectedItem = "2"
            Case 3
                ReturnPeriodGallery.SelectedItem = "3"
            Case 5
                ReturnPeriodGallery.SelectedItem = "5"
            Case 10
                ReturnPeriodGallery.SelectedItem = "10"
            Case IDFIndex6
                ReturnPeriodGallery.SelectedItem = IDFIndex6.ToString
            Case 50
                ReturnPeriodGallery.SelectedItem = "50"
            Case IDFIndex8
                ReturnPeriodGallery.SelectedItem = IDFIndex8.ToString
            ' Any RtnP not in the list falls back to "None" and is reset to 0, so the stored value
            ' and the displayed choice stay in step.
            Case Else
                ReturnPeriodGallery.SelectedItem = "None"
                RtnP = 0
        End Select

        ' For example, an RtnP of 10 shows "Frequency = 10-yr".
        If RtnP > 0 Then
            StatusBarActiveStorm.Text = "Frequency = " & Format(RtnP, "##0") & "-yr"
        Else
            StatusBarActiveStorm.Text = "Frequency = None"
        End If
    End Sub
    Private Sub btnReport_Click(sender As Object, e As RoutedEventArgs) Handles btnReport.Click
        ' On the profile tab the button only opens its context menu, and printing waits for a menu
        ' choice. On other tabs the menu is disabled and printing starts at once.
        If ProfileTab.IsSelected Then
            btnReport.ContextMenu.IsEnabled = True
            btnReport.ContextMenu.IsOpen = True
        Else
            btnReport.ContextMenu.IsEnabled = False
            btnReport.ContextMenu.IsOpen = False
            PrintReports()
        End If
    End Sub
    Public Sub PrintReports()

        If PlanTab.IsSelected Then
            ' With no lines there is nothing to render, so the plan branch shows a message
            ' instead.
            If LastLineNo > 0 Then
                Dim rtb As RenderTargetBitmap = Nothing
                Try
                    ' The canvas is rendered at 96 dpi, so one bitmap pixel equals one
                    ' device-independent unit of the canvas.
                    rtb = New RenderTargetBitmap(Canvas1.ActualWidth,
                                                 Canvas1.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                    rtb.Render(Canvas1)
                    GetPrintPlanRect()
                    ' The plan bounds from GetPrintPlanRect are mapped to canvas units and widened
                    ' by 100 on each side. The crop's top edge is EndY, the mapped maximum Y, and
                    ' its height is CurrentY minus EndY.
                    CurrentX = XCanvas(CurrentX) - 100
                    If CurrentX < 0 Then CurrentX = 0
                    CurrentY = YCanvas(CurrentY) + 100
                    EndX = XCanvas(EndX) + 100
                    EndY = YCanvas(EndY) - 100
                    If EndY < 0 Then EndY = 0
                    ' The left and top edges are clamped at 0 here, the right and bottom ones
                    ' below, so the crop rectangle stays inside the bitmap.
                    Dim w As Integer = EndX - CurrentX 'make cropped bitmap size same as canvas size in screen
                    ' A crop wider or taller than the canvas is cut to the canvas and pinned to
                    ' the left or top edge. For example, on an 800-wide canvas with X from -50 to
                    ' 820, w becomes 800 and CurrentX becomes 0.
                    If w >= Canvas1.ActualWidth Then
                        w = Canvas1.ActualWidth
                        CurrentX = 0
                    End If
                    Dim h As Integer = CurrentY - EndY
                    If h >= Canvas1.ActualHeight Then
                        h = Canvas1.ActualHeight
                        EndY = 0
                    End If
                    ' Shifts the origin back so that origin plus size never passes the right or
                    ' bottom edge. For example, CurrentX 700 with w 200 on an 800-wide canvas
                    ' becomes 600.
                    If CurrentX > Canvas1.ActualWidth - w Then CurrentX = Canvas1.ActualWidth - w
                    If EndY > Canvas1.ActualHeight - h Then EndY = Canvas1.ActualHeight - h
                    Dim cb = New CroppedBitmap(rtb,
                               New Int32Rect(CurrentX, EndY, w, h))
                    BasinModelImage.Height = h
                    BasinModelImage.Width = w
                    BasinModelImage.Source = cb

                Catch
                    Msg = "Sorry! Could not render this report."
                    MessageBox.Show(Msg, "Print Plan View", MessageBoxButton.OK)
                    Report.PlanView = False
                    Exit Sub
                End Try
                Report.PlanView = True
                Dim OutputWin = New CompositeReportWindow
                OutputWin.ShowDialog()
                Report.PlanView = False
            Else
                Msg = "Nothing to print"
                MessageBox.Show(Msg, "Print Plan View", MessageBoxButton.OK)
                Report.PlanView = False
            End If
        ElseIf ProfileTab.IsSelected Then
            ' Report.Lines selects the lines report, whose window gets the profile's EGL, ground
            ' and HGL display toggles. Otherwise the profile canvas is snapshotted as an image.
            If Report.Lines Then
                LineEGLOn = ProfEGLOn
                LineGrndOn = ProfGrndOn
                LineHGLOn = ProfHGLOn
                Dim OutputWin = New CompositeReportWindow
                OutputWin.ShowDialog()
                Report.Lines = False
            Else
                Dim rtbProf As RenderTargetBitmap = New RenderTargetBitmap(Canvas2.ActualWidth, Canvas2.ActualHeight, 96, 96, PixelFormats.Pbgra32)
                rtbProf.Render(Canvas2)
                ProfileImage.Height = Canvas2.ActualHeight
                ProfileImage.Width = Canvas2.ActualWidth
                ProfileImage.Source = rtbProf
                Report.ProfileView = True
                Dim OutputWin = New CompositeReportWindow
                OutputWin.ShowDialog()
                Report.ProfileView = False
            End If

        ElseIf SurfaceTab.IsSelected Then
            Dim rtbSurface As RenderTargetBitmap = New RenderTargetBitmap(Canvas3.ActualWidth, Canvas3.ActualHeight, 96, 96, PixelFormats.Pbgra32)
            rtbSurface.Render(Canvas3)
            SurfaceImage.Height = Canvas3.ActualHeight
            SurfaceImage.Width = Canvas3.ActualWidth
            SurfaceImage.Source = rtbSurface
            Report.SurfaceView = True
            Dim OutputWin = New CompositeReportWindow
            OutputWin.ShowDialog()
            Report.SurfaceView = False

        ElseIf ResultsTab.IsSelected And LastLineNo > 0 Then
            ' ReportNumber chooses the flag. Values 3 and 4 both produce Custom1, and any value
            ' outside 0 to 5 prints nothing with no message.
            Select Case ReportNumber
                Case 0

                    Report.Standard = True
                    Dim OutputWin = New CompositeReportWindow
                    OutputWin.ShowDialog()
                    Report.Standard = False
                Case 1
                    Report.HGL = True
                    Dim OutputWin = New CompositeReportWindow
                    OutputWin.ShowDialog()
                    Report.HGL = False
                Case 2
                    Report.Inlet = True
                    Dim OutputWin = New CompositeReportWindow
                    OutputWin.ShowDialog()
                    Report.Inlet = False
                Case 3, 4
                    Report.Custom1 = True
                    Dim OutputWin = New CompositeReportWindow
                    OutputWin.ShowDialog()
                    Report.Custom1 = False
                Case 5
                    Report.AASHTO = True
                    Dim OutputWin = New CompositeReportWindow
                    OutputWin.ShowDialog()
                    Report.AASHTO = False
            End Select
        Else
            Msg = "Nothing to print"
            MessageBox.Show(Msg, "Print Reports", MessageBoxButton.OK)
        End If
    End Sub
    Private Sub GetPrintPlanRect()
        ' X1T and Y1T are running maxima that start very low, and X2T and Y2T are running minima
        ' that start very high. The results go to EndX/EndY as the maxima and to CurrentX/CurrentY
        ' as the minima.
        Dim X1T As Single = -100000000
        Dim Y1T As Single = -100000000
        Dim X2T As Single = 100000000
        Dim Y2T As Single = 100000000
        ' Both ends of every line are included in the bounds, using ReachStartXs and ReachEndXs
        ' for X and Ycrd and YcrdD for Y.
        For ConnectingScanIndex = 1 To LastLineNo
            If ReachEndXs(ConnectingScanIndex) > X1T Then X1T = ReachEndXs(ConnectingScanIndex)
            If ReachStartXs(ConnectingScanIndex) > X1T Then X1T = ReachStartXs(ConnectingScanIndex)
            If Ycrd(ConnectingScanIndex) > Y1T Then Y1T = Ycrd(ConnectingScanIndex)
            If YcrdD(ConnectingScanIndex) > Y1T Then Y1T = YcrdD(ConnectingScanIndex)
            If ReachEndXs(ConnectingScanIndex) < X2T Then X2T = ReachEndXs(ConnectingScanIndex)
            If ReachStartXs(ConnectingScanIndex) < X2T Then X2T = ReachStartXs(ConnectingScanIndex)
            If Ycrd(ConnectingScanIndex) < Y2T Then Y2T = Ycrd(ConnectingScanIndex)
            If YcrdD(ConnectingScanIndex) < Y2T Then Y2T = YcrdD(ConnectingScanIndex)
        Next ConnectingScanIndex
        'the section is for label plan boundary
        For ConnectingScanIndex = 1 To LbIndex
            If MyLabel(ConnectingScanIndex).X > X1T Then X1T = MyLabel(ConnectingScanIndex).X
            If MyLabel(ConnectingScanIndex).Y > Y1T Then Y1T = MyLabel(ConnectingScanIndex).Y
            If MyLabel(ConnectingScanIndex).X < X2T Then X2T = MyLabel(ConnectingScanIndex).X
            If MyLabel(ConnectingScanIndex).Y < Y2T Then Y2T = MyLabel(ConnectingScanIndex).Y
        Next
        ' Both crossing end points are included only when a crossing exists.
        If Crossing.Exist Then
            If Crossing.X1 > X1T Then X1T = Crossing.X1
            If Crossing.Y1 > Y1T Then Y1T = Crossing.Y1
            If Crossing.X2 > X1T Then X1T = Crossing.X2
            If Crossing.Y2 > Y1T Then Y1T = Crossing.Y2
            If Crossing.X1 < X2T Then X2T = Crossing.X1
            If Crossing.Y1 < Y2T Then Y2T = Crossing.Y1
            If Crossing.X2 < X2T Then X2T = Crossing.X2
            If Crossing.Y2 < Y2T Then Y2T = Crossing.Y2
        End If
        ' With no lines, no labels and no crossing, the sentinels stay in place, so the minima
        ' come out larger than the maxima.
        CurrentX = X2T
        CurrentY = Y2T
        EndX = X1T
        EndY = Y1T
    End Sub
    Private Sub ButCompC_Click(sender As Object, e As RoutedEventArgs) Handles ButCompC.Click

        ' TotalA and Comp are seeded from the current line before the dialog opens. The grid then
        ' shows whatever values the dialog leaves in them.
        TotalA = Area(LineNo)
        Comp = RC(LineNo)
        Dim CompositeDialog As New CompositeCoefficientDialog
        CompositeDialog.ShowDialog()
        RunoffInputGrid.Item(3, 0) = Format(TotalA, "0.000")
        RunoffInputGrid.Item(4, 0) = Format(Comp, "0.00")
        ' Rows 3 and 4 are made editable and then locked again. They are locked if any composite
        ' entry for the line has both a positive area and a positive coefficient.
        RunoffInputGrid.Rows(3).IsReadOnly = False
        RunoffInputGrid.Rows(4).IsReadOnly = False

        For CursorX = 1 To MaxComposite
            If CompA(LineNo, CursorX) > 0.0 And CompRC(LineNo, CursorX) > 0.0 Then
                RunoffInputGrid.Rows(3).IsReadOnly = True
                RunoffInputGrid.Rows(4).IsReadOnly = True
            End If
        Next
        ' Focus goes to the first of area or coefficient that is still zero, or on to row 5 when
        ' both are set.
        If TotalA = 0 Then
            RunoffInputGrid.Select(3, 0)
        ElseIf Comp = 0 Then
            RunoffInputGrid.Select(4, 0)
        Else
            RunoffInputGrid.Select(5, 0)
        End If

    End Sub
    Private Sub ButUndo_Click(sender As Object, e As RoutedEventArgs) Handles ButUndo.Click
        Undo()
        ' Undo is disabled once urIndex reaches 0. Redo is always enabled, with its tooltip taken
        ' from the step just above the current index.
        If urIndex = 0 Then
            ButUndo.IsEnabled = False
        Else
            ButUndo.IsEnabled = True
            ButUndo.ToolTip = undoToolTip(urIndex)
        End If
        ButRedo.IsEnabled = True
        ButRedo.ToolTip = redoToolTip(urIndex + 1)
        ResultsAreCurrent = False

        ' The ground surfaces are rebuilt before any redraw, so the views reflect the restored
        ' data.
        If MainMod.SurfaceON Then UpdateTINGround()
        If MainMod.SurfaceONEx Then UpdateTINGroundEx()

        If ProfileTab.IsSelected Then
            IsEditingProfile = False
            YTicks = 0
            DrawProfile()
        ElseIf PlanTab.IsSelected Then

            RefreshPlan()
        ElseIf SurfaceTab.IsSelected Then
            IsEditingSurface = False
            DrawSurface()
        ElseIf ResultsTab.IsSelected Then
            UpdateResultsGrids()
        End If
        ' Unlike the combo handlers, only the selected tab is redrawn here. The input tabs and the
        ' lines grid are then rebuilt from the restored state.
        SetInputTabs(0)
        UpdateLinesInputGrid()
    End Sub
End Class
