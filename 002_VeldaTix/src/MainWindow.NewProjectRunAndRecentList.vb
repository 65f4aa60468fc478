' Resets the window to an empty project, computes every defined hydrograph in order, opens the
' settings and report dialogs, keeps a five-slot recent-projects list and exports a named grid to
' a file. The routines share window-wide state: the current hydrograph number HNo, the arrays
' indexed 1 to MaxHyd where an empty HydType marks an unused slot, and the BatchRun flag that
' computation routines clear to report failure. The batch run saves HNo first and puts it back on
' each way out. The recent-list code keeps My.Settings.MrfFilePath0 to MrfFilePath4 and the first
' five RecentProjList items in step, with slot 0 the newest.
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region " New Project Initialization "

    ''' <summary>
    ''' StartUp is called first, so every reset below is applied on top of what it sets, and the
    ''' canvas, table grid, charts and selection are then rebuilt for an empty model.
    ''' </summary>
    Public Sub NewProject()

        StartUp()

        ' Blank name and path mean the new project has no file yet.
        HysFilename = ""
        HysFilePath = ""

        SetupQuickResultsGrid()

        BGImageOn = False
        BGImageFilename = Nothing
        BGImageFilePath = Nothing
        Canvas1.Background = New SolidColorBrush(Colors.White)

        Initialize() 'Initialize basin model display

        'Setup default project variables
        ProjTitle = ""
        INeedSaved.ProjectFile = False
        labelContent = "Label"
        ShowPlanLabels = True

        ' Hydrograph numbers run 1 to MaxHyd, so this clears every icon slot, used or not.
        For X = MaxHyd To 1 Step -1
            RemoveIconImage(X) 'remove all basin model icon images from canvas
        Next

        ModelHasBeenModified = False

        'Remove connections
        DrawConnections()

        'turn off selector rect
        TurnOffSelectorRect()

        SizeCanvas()

        'reset slider zoom to 100%
        PlanSlider.Value = 1.0


        'Reset Grid and set HNo to 1
        HNo = 1
        ' HNo starts at 1 because the grid selection below uses row HNo - 1, which is row 0 for
        ' the first hydrograph.
        Rno = 0
        BuildTableGrid()

        SetUpTableGrid()

        GetNextHydrograph()
        GridTable.Select(HNo - 1, 0, True)

        ChooseInputTab()
        SetupChartList()
        TabControl1.SelectedIndex = 0

        'reset selector parameters
        DragSelector = False
        CanvasSelectorMU()
        IsDragging = False
        ImHit = False
        'reset selected array
        For X = 0 To MaxSelections
            ' Zero empties each selection slot; the array runs from 0 to MaxSelections inclusive.
            HydSelections(X) = 0
        Next
        ' GetNextHydrograph and ChooseInputTab run again after the selection array is cleared.
        GetNextHydrograph()
        ChooseInputTab()

    End Sub
#End Region

#Region " Home Tab "


    ''' <summary>
    ''' Computes each hydrograph in ascending number order, choosing the routine by HydType.
    ''' BatchRun stays True for the run; for SCS, reach and pond types a cleared flag shows a
    ''' message, restores HNo and leaves at once, while for other types it is caught after the
    ''' Select and ends the loop.
    ''' </summary>
    Private Sub btnRun_Click(sender As Object, e As RoutedEventArgs) Handles btnRun.Click
        Dim I As Integer
        Dim PrevHydNum As Integer = HNo
        BatchRun = True

        Dim RunCount As Integer = 0
        Dim N As Integer

        ' Counts the defined hydrographs. The count can't exceed MaxHyd, so in practice only an
        ' empty model returns early.
        For N = 1 To MaxHyd
            If HydType(N) <> "" Then RunCount = RunCount + 1
        Next

        If RunCount <= 0 Or RunCount > MaxHyd Then
            BatchRun = False
            Return
        End If

        For N = 1 To MaxHyd
            HNo = N

            ' The wait cursor is set on each pass and cleared on every exit path.
            Mouse.OverrideCursor = Cursors.Wait
            Select Case HydType(HNo)
                Case "Rational"

                    ' Rounds Tc to a whole number of time steps. Example: Tc 17 and Dur 5 give
                    ' 3.4, CInt makes 3, so Tc becomes 15. CInt rounds halves to even, so 12.5
                    ' becomes 10.
                    Tc(HNo) = CInt(Tc(HNo) / Dur) * Dur
                    ' A Tc under half a step rounds to 0 and is raised to one step, e.g. Tc 2 with
                    ' Dur 5 becomes 5.
                    If Tc(HNo) = 0 Then Tc(HNo) = Dur
                    ComputeRatHyd()


                Case "Mod Rational"

                    ' Storage is zeroed for each active return period so the run starts from
                    ' nothing.
                    For X = 1 To Idf
                        If ActiveP(X) = True Then
                            MRStor(HNo, X) = 0.0
                        End If
                    Next

                    For X = 1 To Idf
                        If ActiveP(X) = True Then
                            ' Snaps the fraction MRSDF so Tc times it is a whole number of steps.
                            ' Example: Tc 30, MRSDF 0.4, Dur 5 gives 12 / 5 = 2.4, rounded to 2,
                            ' so 10 / 30 = 0.333. Tc is used as stored and is not rounded in this
                            ' branch.
                            MRSDF(HNo, X) = CInt(Tc(HNo) * MRSDF(HNo, X) / Dur) * Dur / Tc(HNo)
                        End If
                    Next

                    PreModRat()
                    ComputeModRatHyd()


                Case "SCS Runoff"
                    ' Picks the lowest-numbered active storm; 0 means none is active.
                    StormIndex = 0
                    For X = 1 To NoStorms
                        If ActiveStorm(X) = True Then
                            StormIndex = X
                            Exit For
                        End If
                    Next

                    If StormIndex = 0 Then

                        Mouse.OverrideCursor = Nothing
                        MessageBox.Show("There are no activated storms. Cannot continue Batch Run." + Chr(13) + "Please Activate Storms in the Rainfall Window, Precipitation Tab.", "Input Error", MessageBoxButton.OK)
                        BatchRun = False
                        HNo = PrevHydNum
                        Exit Sub
                    End If
                    ' Lag and Tc are kept so they can be put back if ComputeSCSHyd fails and
                    ' clears BatchRun.
                    Dim LagHold As Single = Lag(HNo)
                    Dim TcHold As Single = Tc(HNo)
                    ComputeSCSHyd()
                    If Not BatchRun Then
                        Mouse.OverrideCursor = Nothing
                        Lag(HNo) = LagHold
                        Tc(HNo) = TcHold
                        MessageBox.Show("Something Went Wrong During " + HydType(HNo) + " Calculation for Hyd. No. " + CStr(HNo) + ".", "Sorry, Could Not Complete the Batch Run.", MessageBoxButton.OK)
                        HNo = PrevHydNum
                        Exit Sub
                    End If

                Case "Manual"
                    For I = 1 To Idf
                        If ActiveP(I) = True Then
                            'Get Vol, Qp and Tp for the manual hydrograph for each return period.
                            Vol(HNo, I) = 0.0
                            Qpk(HNo, I) = 0.0
                            Tpk(HNo, I) = 0
                            For X = 0 To Pts - 1
                                ' Volume adds each ordinate times Dur * 60. Example: ordinates 0,
                                ' 4, 4, 2 with Dur 5 give 10 * 300 = 3000.
                                Vol(HNo, I) = Vol(HNo, I) + Hyd(X, HNo, I) * Dur * 60.0F
                                ' Strict greater-than keeps the first of equal peaks. In the
                                ' example above Qpk is 4 and Tpk is 1 * 5 = 5. If all ordinates
                                ' are zero, both stay 0.
                                If Hyd(X, HNo, I) > Qpk(HNo, I) Then
                                    Qpk(HNo, I) = Hyd(X, HNo, I)
                                    Tpk(HNo, I) = X * Dur
                                End If
                            Next
                        End If

                    Next
                Case "Junction"
                    AddHydrographs()

                Case "Reach"
                    ' Only these two methods compute; any other ReachMethod leaves the hydrograph
                    ' unchanged.
                    Select Case ReachMethod(HNo)
                        Case "Modified Att-Kin"
                            ' PreReach can clear BatchRun, and then ComputeReach is skipped.
                            PreReach()
                            If Not BatchRun Then
                                Mouse.OverrideCursor = Nothing
                                MessageBox.Show("Something Went Wrong During " + HydType(HNo) + " Calculation for Hyd. No. " + CStr(HNo) + ".", "Sorry, Could Not Complete the Batch Run.", MessageBoxButton.OK)
                                HNo = PrevHydNum
                                Exit Sub
                            End If

                            ComputeReach()
                        Case "Muskingum-Cunge"
                            PreReachMC()
                            If Not BatchRun Then
                                Mouse.OverrideCursor = Nothing
                                MessageBox.Show("Something Went Wrong During " + HydType(HNo) + " Calculation for Hyd. No. " + CStr(HNo) + ".", "Sorry, Could Not Complete the Batch Run.", MessageBoxButton.OK)
                                HNo = PrevHydNum
                                Exit Sub

                            End If
                            ComputeReachMC()
                    End Select
                Case "Pond Route"

                    ' An unconnected pond starts with zero storage and elevation for every period
                    ' 1 to Idf, active or not.
                    If PondConnect(HNo) = False Then
                        'initialize storage and elevation array to zeros
                        For X = 1 To Idf
                            InMSTOR(HNo, X) = 0.0
                            InMEL(HNo, X) = 0.0
                        Next
                    End If
                    Call ComputePondRoute(False)
                    If Not BatchRun Then
                        Mouse.OverrideCursor = Nothing
                        MessageBox.Show("Something Went Wrong During " + HydType(HNo) + " Calculation for Hyd. No. " + CStr(HNo) + ".", "Sorry, Could Not Complete the Batch Run.", MessageBoxButton.OK)
                        HNo = PrevHydNum
                        Exit Sub
                    End If

                    ' The connected route runs only when the pond route found a solution.
                    If PondConnect(HNo) = True And NoSolution = False Then
                        ComputeConnectedRoute()
                    End If

                Case "Diversion1"
                    ComputeDivert(HNo)
                ' Diversion2 and unknown types do nothing in the run.
                Case "Diversion2"

                Case Else

            End Select
            ' Catches a BatchRun cleared by a routine with no check of its own. NoSolution stays
            ' True through the refresh calls below and is cleared at the end.
            If BatchRun = False Then
                NoSolution = True
                Exit For
            End If
        Next N

        ' The earlier selection is restored and the display refreshed. The project is marked as
        ' needing a save even when the loop stopped early.
        BatchRun = False
        HNo = PrevHydNum
        SetUpTableGrid()
        PlotHyd()
        SetupChartList()
        INeedSaved.ProjectFile = True
        Mouse.OverrideCursor = Nothing
        If NoSolution = True Then NoSolution = False

    End Sub

    ''' <summary>
    ''' Compares the unit system and time step before and after the modal Settings dialog to decide
    ''' what must be rebuilt.
    ''' </summary>
    Private Sub btnSettings_Click(sender As Object, e As RoutedEventArgs) Handles btnSettings.Click

        Dim PrevDur As Single = Dur
        Dim PrevIsMetric As Boolean = GoMetric
        Dim SFResults As New Settings
        SFResults.ShowDialog()

        If GoMetric <> PrevIsMetric Then
            ' Switching units clears the remembered IDF, precipitation and custom storm files and
            ' starts a new project, discarding the current model.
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

        Else
            If Dur <> PrevDur Then
                ' A new time step rebuilds the storm arrays and reselects the first active storm.
                ' Results are not recomputed, so the warning appears once if any hydrograph
                ' exists.
                BuildStormArrays()
                StormIndex = 0
                For X = 1 To NoStorms
                    If ActiveStorm(X) = True Then
                        StormIndex = X
                        Exit For
                    End If
                Next

                For X = 1 To MaxHyd
                    If HydType(X) <> "" Then
                        MessageBox.Show("Click [Run] on the Home tab to update basin model", "Time Interval has changed", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    Private Sub btnReport_Click(sender As Object, e As RoutedEventArgs) Handles btnReport.Click

        'Capture the basin model canvas for the report
        Dim CanvasBitmap As New RenderTargetBitmap(CInt(Canvas1.ActualWidth), CInt(Canvas1.ActualHeight), 96.0, 96.0, PixelFormats.Pbgra32)
        ' Renders the canvas at 96 DPI into a bitmap of its actual size, which becomes the image
        ' used in the report.
        CanvasBitmap.Render(Canvas1)
        BasinModelImage.Height = Canvas1.ActualHeight
        BasinModelImage.Width = Canvas1.ActualWidth
        BasinModelImage.Source = CanvasBitmap

        ' IdfIndex is saved and restored around the report dialog so the current period selection
        ' survives it.
        Dim PrevIdf As Integer = IdfIndex

        Dim win As Window

        'Check if Report options window is already open
        For Each win In Application.Current.Windows

            ' A window is matched by its title text. If "Report Options" is already open it is
            ' brought forward, and no second one is made.
            Dim winTitle As String = win.Title

            Select Case winTitle
                Case "Report Options"
                    win.Show()
                    win.Activate()
                    win.WindowState = WindowState.Normal
                    Return
            End Select

        Next
        Dim Rss As New ReportOptionsWindow
        Rss.ShowDialog()

        IdfIndex = PrevIdf

        ' Only the Input tab (index 0) resets the selection and reloads the input panel; the
        ' results and charts tabs need nothing.
        Select Case TabControl1.SelectedIndex

            Case 0  'User is using Input Tab on the basin model

                'reset selector parameters
                DragSelector = False
                CanvasSelectorMU()
                IsDragging = False
                ImHit = False
                'reset selected array
                For X = 0 To MaxSelections
                    HydSelections(X) = 0
                Next
                GetNextHydrograph()

                ChooseInputTab()

            Case 1  'results tab

            Case 2  'Charts Tab

        End Select
    End Sub


    ''' <summary>
    ''' Moves HysFilePath to the front of the five-slot list. The first Case whose slot matches
    ''' wins. A match in slot k shifts slots 0 to k - 1 down one and leaves later slots alone; no
    ''' match shifts all five and drops slot 4. Example: A, B, C, D, E, opening C, gives C, A, B, D,
    ''' E.
    ''' </summary>
    Public Sub UpdateMRF()
        Dim c As String
        c = HysFilePath

        Select Case c

            Case My.Settings.MrfFilePath0
                'do nothing
            Case My.Settings.MrfFilePath1
                ' Slots are copied from the highest index down, so each value moves before its
                ' source is overwritten.
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = HysFilePath
                ' The list items show file names only, and RecentProjList must already hold at
                ' least five items for these index assignments.
                RecentProjList.Items.Item(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items.Item(0) = Path.GetFileName(HysFilePath)
            Case My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = HysFilePath
                RecentProjList.Items.Item(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items.Item(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items.Item(0) = Path.GetFileName(HysFilePath)
            Case My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = HysFilePath
                RecentProjList.Items.Item(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items.Item(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items.Item(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items.Item(0) = Path.GetFileName(HysFilePath)
            Case My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = HysFilePath
                RecentProjList.Items.Item(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items.Item(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items.Item(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items.Item(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items.Item(0) = Path.GetFileName(HysFilePath)
            Case Else
                My.Settings.MrfFilePath4 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = HysFilePath
                RecentProjList.Items.Item(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items.Item(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items.Item(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items.Item(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items.Item(0) = Path.GetFileName(HysFilePath)
        End Select
    End Sub

    ''' <summary>
    ''' Opens the recent project in the clicked slot on a single click. Any other click count only
    ''' closes the menu and clears the selection.
    ''' </summary>
    Private Sub RecentProjList_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles RecentProjList.MouseLeftButtonUp

        ' Trap single click
        If e.ClickCount = 1 Then

            Ribbon.ApplicationMenu.IsDropDownOpen = False
            ' SaveProjectDialog runs before HysFilePath is replaced by the chosen slot.
            SaveProjectDialog()

            ' The selected index maps straight to MrfFilePath0 to MrfFilePath4; no selection or
            ' any other index stops here.
            Select Case RecentProjList.SelectedIndex

                Case 0
                    HysFilePath = My.Settings.MrfFilePath0
                    HysFilename = Path.GetFileName(My.Settings.MrfFilePath0.ToString)
                Case 1
                    HysFilePath = My.Settings.MrfFilePath1
                    HysFilename = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                Case 2
                    HysFilePath = My.Settings.MrfFilePath2
                    HysFilename = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                Case 3
                    HysFilePath = My.Settings.MrfFilePath3
                    HysFilename = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                Case 4
                    HysFilePath = My.Settings.MrfFilePath4
                    HysFilename = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                Case Else
                    RecentProjList.SelectedIndex = -1  'don't continue
                    Exit Sub
            End Select

            Mouse.OverrideCursor = Cursors.Wait

            RecentProjList.SelectedIndex = -1


            StartUp()
            labelContent = "Label"
            ShowPlanLabels = True

            For X = MaxHyd To 1 Step -1
                RemoveIconImage(X) 'remove all basin model icon images from canvas
            Next

            ' OpenProjectFile runs after the path is set and the old icons are removed.
            OpenProjectFile()

            BuildStormArrays()

            SetupQuickResultsGrid()
            'reset selector parameters
            DragSelector = False
            CanvasSelectorMU()
            IsDragging = False
            ImHit = False
            'reset selected array
            For X = 0 To MaxSelections
                HydSelections(X) = 0
            Next

            ' Icons and labels are drawn only for slots whose HydType is non-empty.
            For X = 1 To MaxHyd
                If HydType(X) <> "" Then
                    AddNewIcon(X)
                    DrawPlanLabels(X)
                End If
            Next

            DrawConnections() 'add connections to canvas

            'turn off selector rect
            TurnOffSelectorRect()

            SizeCanvas()

            SetUpTableGrid()

            GetNextHydrograph()
            ' Grid rows are zero-based while hydrograph numbers start at 1.
            GridTable.Select(HNo - 1, 0, True)

            ChooseInputTab()
            SetupChartList()
            SetupYearRadButs() 'Choose the Storm and Idf for results
            Initialize()
            StatusBarBGImageName.Text = BGImageFilename
            ' A project just opened starts as unmodified.
            INeedSaved.ProjectFile = False
            Mouse.OverrideCursor = Nothing

        Else
            Ribbon.ApplicationMenu.IsDropDownOpen = False
            RecentProjList.SelectedIndex = -1
        End If

    End Sub

    Private Sub btnHelp_Click(sender As Object, e As RoutedEventArgs) Handles btnHelp.Click
        GetHelp()
    End Sub

#End Region

    ''' <summary>
    ''' Looks up the grid by name in PrimaryGrid's name scope and saves it in the format picked by
    ''' the chosen file's extension, ignoring case. Any name not ending in .csv or .txt is saved as
    ''' HTML. A cancelled dialog writes nothing, and the Using block closes the stream.
    ''' </summary>
    Public Sub ExportGrid(ByVal Gridname As String)
        Dim ExpGrid As C1FlexGrid = CType(PrimaryGrid.FindName(Gridname), C1FlexGrid)

        Dim dialog As New Microsoft.Win32.SaveFileDialog
        dialog.Filter = "Csv files (*.csv)|*.csv|Txt files (*.txt)|*.txt|Html files (*.html)|*.html"

        If dialog.ShowDialog.GetValueOrDefault Then
            Using stream As Stream = dialog.OpenFile
                If dialog.SafeFileName.EndsWith(".csv", System.StringComparison.OrdinalIgnoreCase) Then
                    ExpGrid.Save(stream, FileFormat.Csv)
                ElseIf dialog.SafeFileName.EndsWith(".txt", System.StringComparison.OrdinalIgnoreCase) Then
                    ExpGrid.Save(stream, FileFormat.Text)
                Else
                    ExpGrid.Save(stream, FileFormat.Html)
                End If
            End Using
        End If
    End Sub


    Private Sub MenuExportHydGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuExportHydGrid.Click
        ' Exports the hydrograph results grid named ChartGrid.
        ExportGrid("ChartGrid")
    End Sub


End Class
