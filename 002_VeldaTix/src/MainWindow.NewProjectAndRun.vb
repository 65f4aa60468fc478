' Handles four jobs on the main window: resetting it for a new basin project, computing every
' defined hydrograph as a batch, applying changes from the Settings dialog, and building a
' snapshot of the basin canvas before opening the report options. They share window-level state:
' the per-hydrograph arrays indexed by hydrograph number (HydType, Tc, Vol, Qpk and others), the
' current number HNo, the selection array HydSelections, and the BatchRun flag. The batch run
' visits hydrographs in ascending number order. It reads BatchRun after the compute routines to
' find out whether one of them failed. A changed unit system in Settings falls back to NewProject.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Resets the window in a fixed order: file names and grids first, then the canvas, the model
    ''' and the table, and finally the chart and selection state. GetNextHydrograph and
    ''' ChooseInputTab run once after the table is built and again after the selection array has
    ''' been zeroed.
    ''' </summary>
    Public Sub NewProject()
        StartUp()
        HysFilename = ""
        HysFilePath = ""
        SetupQuickResultsGrid()
        SetupYearRadButs()
        RefreshDesStormCombo()
        BGImageOn = False
        BGImageFilename = vbNullString
        BGImageFilePath = vbNullString
        LbIndex = 0
        ' Clearing the canvas also removes the drag rectangle and the six selection rectangles.
        ' They are added back at once because later code, such as the batch run, positions
        ' SelRect1 on the canvas.
        Canvas1.Children.Clear()
        Canvas1.Children.Add(SelRectDrag)
        SelRectDrag.Visibility = Visibility.Hidden
        Canvas1.Children.Add(SelRect1)
        Canvas1.Children.Add(SelRect2)
        Canvas1.Children.Add(SelRect3)
        Canvas1.Children.Add(SelRect4)
        Canvas1.Children.Add(SelRect5)
        Canvas1.Children.Add(SelRect6)
        Canvas1.Background = New SolidColorBrush(Colors.White)
        Initialize()
        ProjTitle = ""
        INeedSaved.ProjectFile = False
        labelContent = "Label"
        ShowPlanLabels = True
        ModelHasBeenModified = False
        ButLockUnlock.IsChecked = False
        RefreshBasinModel(True)
        PlanSlider.Value = 1
        ' Hydrograph numbers start at 1 while grid rows start at 0, so HNo = 1 selects grid row 0.
        HNo = 1
        Rno = 0
        GroupFont.Visibility = Visibility.Visible
        GridSettings.Visibility = Visibility.Visible
        ImAddingText = False
        ImAddingTextBox = False
        BuildTableGrid()
        SetUpTableGrid()
        GetNextHydrograph()
        GridTable.Select(HNo - 1, 0, True)
        ChooseInputTab()

        C1ChartButRain.IsChecked = False
        C1ChartButElvt.IsChecked = False
        C1ChartButVol.IsChecked = False
        ChartButPond.IsChecked = False
        SetupChartList()
        C1ChartNumericBut.IsChecked = False
        ChartButPond.IsChecked = False
        ChartGridOn = False
        ' With the chart grid off, the chart border spans both rows and the grid border is
        ' collapsed.
        Grid.SetRowSpan(ChartBorder, 2)
        Grid.SetRowSpan(ChartGridBorder, 2)
        ChartGridBorder.Visibility = Visibility.Collapsed
        ChartBorder.UpdateLayout()
        PlotElev = 0
        DoNotRefresh = False
        PlanViewPond = False
        UpperPondView = True
        TabControl1.SelectedIndex = 0
        DragSelector = False
        CanvasSelectorMU()
        IsDragging = False                      ' Flag indicating whether the mouse button is pressed down.
        ImHit = False
        ' The loop bound is inclusive, so slots 0 through MaxSelections are all cleared.
        For X = 0 To MaxSelections
            HydSelections(X) = 0
        Next
        GetNextHydrograph()
        ChooseInputTab()

    End Sub

    ''' <summary>
    ''' Computes each hydrograph slot from 1 to MaxHyd according to its HydType, with BatchRun set
    ''' to True for the whole run. Several branches check BatchRun after a compute or preparation
    ''' routine and stop the run with a message if it has been cleared. After the loop, the handler
    ''' restores the hydrograph and selection that were current, refreshes the table, results and
    ''' chart, and marks the project as needing to be saved.
    ''' </summary>
    Private Sub btnRun_Click(sender As Object, e As RoutedEventArgs) Handles btnRun.Click
        'save basin Model, compute all hydrographs
        Dim k As Integer
        Dim J As Integer
        Dim HydIndex As Integer
        Dim SaveHyd As Integer
        Dim SaveHydSelection As Integer
        Dim LastHyd As Integer

        ' HNo is overwritten for every hydrograph in the loop, so the current number and first
        ' selection are kept here and restored afterwards.
        SaveHyd = HNo
        SaveHydSelection = HydSelections(1)
        LastHyd = 0
        J = MaxHyd

        BatchRun = True
        Dim countUsedHyds As Integer = 0
        ' Counts the slots with a non-empty type. If there are none, the handler returns before
        ' anything is computed, leaving BatchRun False.
        For HydIndex = 1 To J
            If HydType(HydIndex) <> "" Then
                countUsedHyds += 1
            End If
        Next

        If countUsedHyds <= 0 Or countUsedHyds > MaxHyd Then
            BatchRun = False
            Exit Sub
        End If

        ' Only a warning: it is shown once, for the first Rational or Mod Rational hydrograph
        ' found while the interval is not 1 minute, and the run then continues.
        For HydIndex = 1 To J
            If (HydType(HydIndex) = "Rational" Or HydType(HydIndex) = "Mod Rational") And Dur <> 1 Then
                Msg = "Rational method hydrographs should use a 1-minute Time Interval for maximum accuracy."
                Msg += vbCr & vbCr & "Please reset the Time Interval to 1 minute for this project in Settings."
                MessageBox.Show(Msg, "Time Interval Warning", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit For
            End If
        Next

        Dim MyBar As New ProgressBar
        TurnOffSelectorRect()
        ' The highlight only moves while the first tab is shown. SelRect1 is placed half an icon
        ' left and up from the hydrograph's coordinates, less the rectangle offsets. For example,
        ' XCoord 300, IconWid 40 and RectOffsetX 5 give Left = 275.
        For HydIndex = 1 To J
            If HydType(HydIndex) <> "" And TabControl1.SelectedIndex = 0 Then
                SelRect1.SetValue(Canvas.LeftProperty, XCoord(HydIndex) - IconWid * 0.5 - RectOffsetX)
                SelRect1.SetValue(Canvas.TopProperty, YCoord(HydIndex) - IconHt * 0.5 - RectOffsetY)
                SelRect1.Visibility = Visibility.Visible
                MyBar.Minimum = 0
                MyBar.Maximum = 100
                MyBar.Value = 0
                Dim i As Double = 0
                Dim updatePbDelegate As New UpdateProgressBarDelegate(AddressOf MyBar.SetValue)
                ' Each pass raises the bar by 0.2 through Dispatcher.Invoke at Background
                ' priority, which lets pending higher-priority work such as rendering run first,
                ' so the moved highlight is drawn before computing starts. RangeBase coerces Value
                ' to Maximum once i passes 100, which ends the loop after about 500 passes.
                While MyBar.Value <> MyBar.Maximum
                    i += 0.2
                    Me.Dispatcher.Invoke(updatePbDelegate,
                        DispatcherPriority.Background,
                        New Object() {System.Windows.Controls.Primitives.RangeBase.ValueProperty,
                                    i})
                End While
            Else
                SelRect1.Visibility = Visibility.Hidden
            End If
            HNo = HydIndex
            'check for active hydrograph, run as a Rational Method Hydrograph

            Select Case HydType(HNo)
                Case "Rational"
                    'Check Tc to assure it is a multiple of Dur
                    Tc(HNo) = CInt(Tc(HNo) / Dur) * Dur
                    ' A Tc under half an interval rounds to 0, so it is raised to one interval.
                    If Tc(HNo) = 0 Then Tc(HNo) = Dur
                    ComputeRatHyd()
                    LastHyd = HNo
                Case "Mod Rational"
                    'Check Tc to assure that SDF row values are multiples of Dur
                    ModRatRow = 0
                    ' Storage for each active frequency is zeroed before it is recomputed.
                    For X = 1 To Idf
                        If ActiveP(X) = True Then MRStor(HNo, X) = 0
                    Next
                    For X = 1 To Idf
                        If ActiveP(X) = True Then
                            ' MRSDF is held as a fraction of Tc; it is adjusted so that Tc times
                            ' the fraction is a whole number of intervals. With Tc 30, MRSDF 0.55
                            ' and Dur 2: 30 × 0.55 / 2 = 8.25, which rounds to 8, giving 16 / 30 ≈
                            ' 0.533.
                            MRSDF(HNo, X) = CInt(Tc(HNo) * MRSDF(HNo, X) / Dur) * Dur / Tc(HNo)
                        End If
                    Next
                    PreModRat()
                    ' If PreModRat clears BatchRun, the handler returns to the input tab without a
                    ' message and without the restore steps after the loop.
                    If BatchRun = True Then
                        ComputeModRatHyd()
                        LastHyd = HNo
                    Else
                        ChooseInputTab()
                        Exit Sub
                    End If
                Case "NRCS Runoff"
                    ' The first active storm becomes StormIndex. If no storm is active, the run is
                    ' stopped with a message.
                    StormIndex = 0
                    For X = 1 To NoStorms
                        If ActiveStorm(X) = True Then
                            StormIndex = X
                            Exit For
                        End If
                    Next X
                    If StormIndex = 0 Then
                        Mouse.OverrideCursor = Nothing
                        MessageBox.Show("There are no activated storms. Cannot continue Batch Run." & vbCr &
                            "Please Activate Storms in the Rainfall Window, Precipitation Tab.",
                            "Input Error", MessageBoxButton.OK)
                        BatchRun = False
                        ChooseInputTab()
                        Exit Sub
                    End If
                    ' Lag and Tc are restored only when ComputeSCSHyd clears BatchRun; after a
                    ' successful run, whatever values it leaves are kept.
                    Dim tmpLag As Single = Lag(HNo)
                    Dim tmpTc As Single = Tc(HNo)
                    ComputeSCSHyd()
                    LastHyd = HNo
                    If Not BatchRun Then
                        Mouse.OverrideCursor = Nothing
                        Lag(HNo) = tmpLag
                        Tc(HNo) = tmpTc
                        MessageBox.Show("An error occurred during " & HydType(HNo) & " calculation for Hyd. No. " & HNo.ToString & ".", "Could Not Complete Batch Run", MessageBoxButton.OK)
                        ChooseInputTab()
                        Exit Sub
                    End If
                Case "Malcom"
                    StormIndex = 0
                    For X = 1 To NoStorms
                        If ActiveStorm(X) = True Then
                            StormIndex = X
                            Exit For
                        End If
                    Next X
                    If StormIndex = 0 Then
                        Mouse.OverrideCursor = Nothing
                        MessageBox.Show("There are no activated storms. Cannot continue Batch Run." & vbCr &
                            "Please Activate Storms in the Rainfall Window, Precipitation Tab.",
                            "Input Error", MessageBoxButton.OK)
                        BatchRun = False
                        ChooseInputTab()
                        Exit Sub
                    End If
                    If BatchRun Then
                        ComputeMalcomHyd()
                        If Not BatchRun Then
                            Mouse.OverrideCursor = Nothing
                            MessageBox.Show("An error occurred during " & HydType(HNo) & " calculation for Hyd. No. " & HNo.ToString & ".", "Could Not Complete Batch Run", MessageBoxButton.OK)
                            ChooseInputTab()
                            Exit Sub
                        End If
                        LastHyd = HNo
                    Else
                        ChooseInputTab()
                        Exit Sub
                    End If
                Case "Manual"
                    ' Recomputes results from the stored ordinates for each active frequency.
                    ' Volume adds flow × Dur × 60, converting the interval in minutes to seconds.
                    ' Ordinates 0, 10, 20, 10 with Dur 5 give Vol = 40 × 300 = 12000, Qpk = 20 and
                    ' Tpk = 10. The strict > keeps the first of several equal peaks.
                    For k = 1 To Idf
                        If ActiveP(k) Then
                            Vol(HNo, k) = 0
                            Qpk(HNo, k) = 0
                            Tpk(HNo, k) = 0

                            For X = 0 To Pts - 1
                                Vol(HNo, k) = Vol(HNo, k) + Hyd(X, HNo, k) * Dur * 60
                                If Hyd(X, HNo, k) > Qpk(HNo, k) Then
                                    Qpk(HNo, k) = Hyd(X, HNo, k)
                                    Tpk(HNo, k) = X * Dur
                                End If
                            Next
                        End If
                    Next
                    LastHyd = HNo
                Case "Junction"
                    AddHydrographs()
                    LastHyd = HNo
                Case "Reach"
                    ' An empty reach method is stored back as Modified Att-Kin before it is
                    ' chosen.
                    If ReachMethod(HNo) = "" Then ReachMethod(HNo) = "Modified Att-Kin"
                    Select Case ReachMethod(HNo)
                        Case "Modified Att-Kin"
                            PreReach()
                            If Not BatchRun Then
                                Mouse.OverrideCursor = Nothing
                                MessageBox.Show("An error occurred during " & HydType(HNo) & " calculation for Hyd. No. " & HNo.ToString & ".", "Could Not Complete Batch Run", MessageBoxButton.OK)
                                ChooseInputTab()
                                Exit Sub
                            Else
                                ComputeReach()
                                LastHyd = HNo
                            End If
                        Case "Muskingum-Cunge"
                            PreReachMC()
                            If Not BatchRun Then
                                Mouse.OverrideCursor = Nothing
                                MessageBox.Show("An error occurred during " & HydType(HNo) & " calculation for Hyd. No. " & HNo.ToString & ".", "Could Not Complete Batch Run", MessageBoxButton.OK)
                                ChooseInputTab()
                                Exit Sub
                            Else
                                ComputeReachMC()
                                LastHyd = HNo
                            End If
                    End Select
                Case "Pond Route"
                    ' For a pond that is not connected, the InMEL and InMSTOR values for every
                    ' frequency are cleared before routing.
                    If PondConnect(HNo) = False Then
                        For X = 1 To Idf
                            InMEL(HNo, X) = 0
                            InMSTOR(HNo, X) = 0
                        Next
                    End If
                    ' Rno is taken from Rn for this hydrograph before ComputePondRoute runs.
                    Rno = Rn(HNo)
                    ComputePondRoute(False)
                    If Not BatchRun Then
                        Mouse.OverrideCursor = Nothing
                        MessageBox.Show("An error occurred during " & HydType(HNo) & " calculation for Hyd. No. " & HNo.ToString & ".", "Could Not Complete Batch Run", MessageBoxButton.OK)
                        ChooseInputTab()
                        Exit Sub
                    Else
                        'a pool element was computed, run a connected pond/reach hydrological river system
                        If PondConnect(HNo) = True And NoSolution = False Then
                            ComputeConnectedRoute()
                        End If
                        LastHyd = HNo
                    End If
                Case "Diversion1"
                    ComputeDivert(HNo)
                    LastHyd = HNo
                Case "Diversion2"
                    ' Diversion2 computes nothing here; it only counts as the last hydrograph
                    ' reached.
                    LastHyd = HNo
            End Select

            ' Catches branches that clear BatchRun without returning themselves. NoSolution is set
            ' so that the completion message below is skipped.
            If BatchRun = False Then
                NoSolution = True
                Exit For
            End If

        Next

        BatchRun = False
        HNo = SaveHyd
        HydSelections(1) = SaveHydSelection
        TurnOnSelectorRect(HydSelections(1))
        SetUpTableGrid()
        UpdateQuickResultsGrid(HNo)
        PlotHyd()
        SetupChartList()
        INeedSaved.ProjectFile = True
        Mouse.OverrideCursor = Nothing
        ' NoSolution is reset here, so each run starts without it.
        If NoSolution = True Then
            NoSolution = False
            Exit Sub
        End If

        ' Hydrographs are visited in ascending order, so LastHyd is the highest-numbered one
        ' computed; the message names the range 1 to LastHyd even if some slots in between are
        ' empty.
        Msg = "Batch Run Hydrographs 1 through " & LastHyd.ToString & " is complete."
        MessageBox.Show(Msg, "Batch Run Complete", MessageBoxButton.OK)

    End Sub

    ''' <summary>
    ''' Dur and GoMetric are kept before the modal dialog so that changes made inside it can be
    ''' detected. A unit change clears the stored IDF, precipitation and custom storm paths and
    ''' starts a new project. An interval change rebuilds the storm arrays, reselects the first
    ''' active storm and updates the status text.
    ''' </summary>
    Private Sub btnSettings_Click(sender As Object, e As RoutedEventArgs) Handles btnSettings.Click
        Dim sgDur As Single
        Dim sgMetric As Boolean
        sgDur = Dur
        sgMetric = GoMetric

        Dim sWindow As New Settings
        sWindow.ShowDialog()

        If GoMetric <> sgMetric Then
            'remove file paths
            My.Settings.IDFFilePathSetting = ""
            IDFFilePath = ""
            IdfFilename = ""
            My.Settings.PrecipFilePathSetting = ""
            PrecipFilePath = ""
            PrecipFilename = ""
            My.Settings.CustomStormFilePathSetting = ""
            CustomStormFilename = ""
            CustomStormFilePath = ""
            NewProject()
            Exit Sub
        End If

        If Dur <> sgDur Then
            BuildStormArrays()

            'if there are activated storms, make sure StormIndex is activated
            StormIndex = 0
            For X = 1 To NoStorms
                If ActiveStorm(X) = True Then
                    StormIndex = X
                    Exit For
                End If
            Next

            'display new Time Interval in ribbon information status bar
            TIntText.Text = "Time Interval = " & Dur.ToString & " min"

            'check for any influence on hydrographs
            For X = 1 To MaxHyd
                ' The warning is shown once, at the first defined hydrograph, and the handler
                ' returns, so SetUpTableGrid below is not reached on that path.
                If HydType(X) <> "" Then
                    MessageBox.Show("Click [Run] on the Home tab to update basin model", "Time Interval has changed", MessageBoxButton.OK, MessageBoxImage.Warning)
                    Exit Sub
                End If
            Next

        End If

        SetUpTableGrid()

    End Sub

    ''' <summary>
    ''' Finds a box that encloses every icon and map label, renders the canvas to a bitmap, and
    ''' crops it to that box for the report image. It then either brings an open Report Options
    ''' window forward or shows a new one modally.
    ''' </summary>
    Private Sub btnReport_Click(sender As Object, e As RoutedEventArgs) Handles btnReport.Click
        Dim MaxxX As Single = 0
        Dim MaxxY As Single = 0
        Dim MinxX As Single = 10000000.0F
        Dim MinxY As Single = 10000000.0F
        Dim Idx As Integer

        ' The maximum is taken over every slot. The margins added below are three icon widths and
        ' two icon heights.
        For Idx = 1 To MaxHyd
            If XCoord(Idx) > MaxxX Then MaxxX = XCoord(Idx)
            If YCoord(Idx) > MaxxY Then MaxxY = YCoord(Idx)
        Next

        'increase max size a little to account for icon image width
        MaxxX = MaxxX + 3 * IconWid
        MaxxY = MaxxY + 2 * IconHt

        ' Coordinates of 0 or less are ignored for the minimum. For example, icons at x 200 and
        ' 500 with IconWid 40 give a maximum of 620, a minimum of 80 and a width of 540.
        For Idx = 1 To MaxHyd
            If XCoord(Idx) < MinxX And XCoord(Idx) > 0 Then MinxX = XCoord(Idx)
            If YCoord(Idx) < MinxY And YCoord(Idx) > 0 Then MinxY = YCoord(Idx)
        Next

        'reduce minimum size a little to account for icon image width
        MinxX = MinxX - 3 * IconWid
        If MinxX < 0 Then MinxX = 0
        MinxY = MinxY - 2 * IconHt
        If MinxY < 0 Then MinxY = 0

        'if map labels have been added, check their positions
        If LbIndex > 0 Then
            Dim MyLabel2 As Label = New Label
            Dim DSize As Size

            ' Each label is measured with unlimited space to get its natural size. Its far edge
            ' can push the maximum out, while only its origin can lower the minimum.
            For Idx = 1 To LbIndex
                MyLabel2.Content = MyLabel(Idx).Text
                MyLabel2.FontSize = MyLabel(Idx).FSize
                MyLabel2.Measure(New Size([Double].PositiveInfinity, [Double].PositiveInfinity))
                DSize = MyLabel2.DesiredSize

                If MyLabel(Idx).X + DSize.Width > MaxxX Then MaxxX = CSng(MyLabel(Idx).X + DSize.Width)
                If MyLabel(Idx).Y + DSize.Height > MaxxY Then MaxxY = CSng(MyLabel(Idx).Y + DSize.Height)

            Next
            For Idx = 1 To LbIndex
                If MyLabel(Idx).X < MinxX And MyLabel(Idx).X > 0 Then MinxX = MyLabel(Idx).X
                If MyLabel(Idx).Y < MinxY And MyLabel(Idx).Y > 0 Then MinxY = MyLabel(Idx).Y
            Next
        End If

        Dim ImWid As Double = MaxxX - MinxX
        Dim ImHt As Double = MaxxY - MinxY

        ' Width and height are clamped to the canvas. If the crop rectangle still reaches past the
        ' bitmap, CroppedBitmap throws and the catch uses the whole canvas image instead.
        If ImWid > Canvas1.ActualWidth Then ImWid = Canvas1.ActualWidth
        If ImHt > Canvas1.ActualHeight Then ImHt = Canvas1.ActualHeight

        ' At 96 DPI one pixel equals one device-independent unit, so canvas coordinates can be
        ' used directly as crop pixels.
        Dim RenBit As RenderTargetBitmap =
            New RenderTargetBitmap(CInt(Canvas1.ActualWidth),
                                CInt(Canvas1.ActualHeight), 96,
                                96, PixelFormats.Pbgra32)
        RenBit.Render(Canvas1)

        Try
            ' When a background image is on, the full canvas is used without cropping.
            If ImWid > 0 And ImHt > 0 And BGImageOn = False Then
                Dim crpBit As CroppedBitmap = New CroppedBitmap(RenBit,
                                          New Int32Rect(CInt(MinxX), CInt(MinxY), CInt(ImWid), CInt(ImHt)))
                BasinModelImage.Source = crpBit
                BasinModelImage.Height = ImHt
                BasinModelImage.Width = ImWid
            Else
                BasinModelImage.Source = RenBit
                BasinModelImage.Height = Canvas1.ActualHeight
                BasinModelImage.Width = Canvas1.ActualWidth
            End If
        Catch ex As Exception
            BasinModelImage.Source = RenBit
            BasinModelImage.Height = Canvas1.ActualHeight
            BasinModelImage.Width = Canvas1.ActualWidth
        End Try

        'save IdfIndex so that it is reset after user clicks Reports button in ribbon
        Dim SaveIndex As Integer = IdfIndex

        ' If a Report Options window already exists, it is shown, activated and restored, and the
        ' handler returns before the IdfIndex reset and tab refresh below.
        For Each win As Window In Application.Current.Windows
            Dim winTitle As String = win.Title
            If winTitle = "Report Options" Then
                'Show the window
                win.Show()
                'Activate the window
                win.Activate()
                'Restore the window if minimized
                win.WindowState = WindowState.Normal
                Exit Sub
            End If
        Next

        Dim ReportWindow As New ReportOptionsWindow()
        ' ShowDialog blocks until the window closes, so IdfIndex is restored only after the report
        ' work is finished.
        ReportWindow.ShowDialog()

        'reset IdfIndex so that any changes made within report are transparent to main application
        IdfIndex = SaveIndex
        ' Only the hydrograph sheet tab gets its selection cleared and its input tab refreshed;
        ' the other tabs are left as they are.
        Select Case TabControl1.SelectedIndex
            Case 0
                'Hydrograph Sheet
                DragSelector = False
                CanvasSelectorMU()
                IsDragging = False
                ImHit = False
                For X = 0 To MaxSelections
                    HydSelections(X) = 0
                Next
                GetNextHydrograph()
                ChooseInputTab()
            Case 1
                'Map View
            Case 2

        End Select

    End Sub

End Class
