' Builds and tears down the main window. Loaded runs first: it sizes the canvases to their hosts,
' calls StartUp and then Initialize, builds the shared gradient brushes and palette images, and
' rebuilds every result grid from empty before opening any project file passed at launch.
' ContentRendered runs after the first render: it builds the table grid and runs the registration
' and re-authorization checks, which can change the window title. Closing asks for confirmation
' unless ExitFromMenu is set, offers to save the project, and only then writes user preferences to
' My.Settings and shuts the application down. The methods share state through class-level fields
' and My.Settings rather than through parameters.
Imports System.Data.OleDb
Imports System.IO
Imports System.Deployment.Application
Imports System.ComponentModel
Imports System.Windows.Input.Mouse
Imports System.Math
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Microsoft.Win32

Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Windows.Controls.Primitives
Imports System.Windows.Annotations.Storage
Imports Microsoft.Windows.Controls

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Copies the current file names and paths into the status bar, using names as text and full
    ''' paths as tooltips, and hides the drag rectangle and the six selection rectangles. Because it
    ''' only reads shared fields, it can be called again to refresh after they change; for example,
    ''' a Dur of 5 shows "Time Interval = 5 min".
    ''' </summary>
    Public Sub Initialize()
        SetWindowTitle()
        StatusBarBGImageName.Text = BGImageFilename
        StatusBarPrecipName.Text = PrecipFilename
        StatusBarPrecipName.ToolTip = PrecipFilePath
        StatusBarIDFName.Text = IdfFilename
        StatusBarIDFName.ToolTip = IDFFilePath
        StatusBarCustomName.Text = CustomStormFilename
        StatusBarCustomName.ToolTip = CustomStormFilePath
        TIntText.Text = "Time Interval = " & Dur.ToString & " min"
        ' GetRainfallName is only called once the window has loaded, so calling Initialize earlier
        ' leaves the active storm label unchanged.
        If IsLoaded Then StatusBarActiveStorm.Text = GetRainfallName()
        SelRectDrag.Visibility = Visibility.Hidden
        SelRect1.Visibility = Visibility.Hidden
        SelRect2.Visibility = Visibility.Hidden
        SelRect3.Visibility = Visibility.Hidden
        SelRect4.Visibility = Visibility.Hidden
        SelRect5.Visibility = Visibility.Hidden
        SelRect6.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Close only goes ahead once every check passes; each early Exit Sub sets e.Cancel so the
    ''' window stays open and no settings are written.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Dim Msg As Object

        ' A close started from the menu has already been confirmed there, so the Yes/No prompt is
        ' skipped.
        If ExitFromMenu = False Then
            Msg = Windows.MessageBox.Show("Exit VeldaTix?", "Close VeldaTix", MessageBoxButton.YesNo, MessageBoxImage.Question)

            ' MessageBoxResult.No and Yes have the same numeric values as vbNo and vbYes, which is
            ' why the Object result can be matched against them; Yes falls through to the save
            ' step.
            Select Case Msg
                Case vbNo
                    e.Cancel = True
                    Exit Sub
                Case vbYes
            End Select

        End If

        SaveProjectDialog()

        ' LetsCancel is read after SaveProjectDialog returns; when set, it is cleared first so the
        ' next close attempt starts fresh, and then the close is cancelled.
        If LetsCancel = True Then
            LetsCancel = False
            e.Cancel = True
            Exit Sub
        End If

        ' Preferences are saved only when the close is actually happening, so a cancelled close
        ' leaves the stored settings untouched.
        My.Settings.ShowPlanLabelsSetting = ShowPlanLabels
        My.Settings.ChartLegendOnSetting = ChartLegendOn
        ' RestoreBounds gives the normal-state position and size even when the window is maximized
        ' or minimized.
        My.Settings.WindowPosition = Me.RestoreBounds
        My.Settings.TISetting = DefaultTimeInterval
        My.Settings.ShapeFactorSetting = ShapeFactor
        My.Settings.DefaultnValueSetting = DefaultnValue
        My.Settings.DefaultOrificeCoeffSetting = DefaultOrificeCoeff
        My.Settings.DefaultWeirCoeffSetting = DefaultWeirCoeff
        My.Settings.SnapToGrid = SnaptoGridCheck.IsChecked
        My.Settings.GridSize = GridSizecmb.SelectedIndex
        My.Settings.ShowGrid = ShowGridCheck.IsChecked
        My.Settings.Save()

        ' Shutdown ends the whole application, not just this window, once the settings are saved.
        Application.Current.Shutdown()

    End Sub

    ''' <summary>
    ''' Runs after the first render, so the registration dialog appears over a visible main window.
    ''' </summary>
    Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

        SetUpTableGrid()

        ' Check Registration status and expiration on startup

        Dim DaysRemaining As TimeSpan

        Try
            ' For an unregistered copy the dialog is shown modally; IsReg is read again afterwards
            ' because the dialog is expected to update it.
            If My.Settings.IsReg = False Then

                Dim Registration As New Register
                Registration.ShowDialog()

                If My.Settings.IsReg = True Then
                    SetWindowTitle()
                End If

            End If

            ' Re-Authorize every 7 days
            If My.Settings.SerialNumber.StartsWith("Sub") And My.Settings.IsReg = True Then

                Dim XDate As DateTime = DateTime.Now.ToString("u")

                ' CompareTo returns zero or less while the expiry date is today or later, and
                ' nothing happens then; only a past expiry date leads to the day count.
                Select Case XDate.Date.CompareTo(My.Settings.ExpDate.Date)
                    Case Is <= 0    ' exp date >= today
                    Case Is > 0     ' exp date < today
                        ' For example, an expiry date ten days ago gives 10 days, which is more
                        ' than 7 and triggers a check; exactly 7 days past does not.
                        DaysRemaining = XDate.Date - My.Settings.ExpDate.Date
                        If DaysRemaining.Days > 7 Then
                            ActivateEDDProduct("License Check", My.Settings.SerialNumber)
                            ' The gap is worked out again from the stored expiry date after
                            ' ActivateEDDProduct, so registration is cleared and saved only if
                            ' that date is still more than seven days in the past.
                            DaysRemaining = XDate.Date - My.Settings.ExpDate.Date
                            If DaysRemaining.Days > 7 Then
                                My.Settings.IsReg = False
                                My.Settings.Save()
                            End If
                        End If
                End Select
            End If

        Catch ex As Exception
            ' Any failure in the checks is shown to the user and does not stop startup; the title
            ' is still refreshed below.
            MsgBox(ex.Message)
        End Try

        SetWindowTitle()

    End Sub

    ''' <summary>
    ''' Builds the title in a fixed order: project name or "New Project", the program label and
    ''' AppVersion, then a trial or license suffix, then the unit system. For example, a registered
    ''' metric project named Pond.hys gives "Pond.hys - ... &lt;AppVersion&gt; - &lt;License&gt; -
    ''' Metric Units".
    ''' </summary>
    Sub SetWindowTitle()
        ' In Visual Basic, a string compared to Nothing with = is also equal when it is empty, so
        ' an empty name counts as a new project as well.
        If HysFilename = Nothing Then
            Title = "New Project - VeldaTix 2025 "
        Else
            Title = HysFilename & " - VeldaTix 2025 "
        End If

        Title = Title & AppVersion

        ' The trial suffix takes precedence; a registered copy with an empty License string gets
        ' no suffix at all.
        If My.Settings.IsReg = False Then
            Title = Title & " - Trial Version"
        ElseIf My.Settings.License <> "" Then
            Title = Title & " - " & My.Settings.License
        End If

        If GoMetric Then
            Title = Title & " - Metric Units"
        Else
            Title = Title & " - U.S. Customary Units"
        End If

    End Sub

    ''' <summary>
    ''' Every setup step runs inside one Try, so an exception stops all later steps, including
    ''' opening a project file passed at launch, and shows only a message box.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Try

            ' ActualHeight and ActualWidth are only meaningful after layout, which is why the
            ' canvas is sized here rather than in the constructor.
            Canvas1.Height = ScrollViewer1.ActualHeight
            Canvas1.Width = ScrollViewer1.ActualWidth

            ' Half the size difference centres a selection rectangle on an icon; for example, an
            ' 80-wide rectangle around a 64-wide icon gives an offset of 8.
            RectOffsetX = (SelRect1.Width - IconWid) / 2
            RectOffsetY = (SelRect1.Height - IconHt) / 2

            ' StartUp runs before Initialize so the status bar reads the values that StartUp sets.
            StartUp()
            Initialize()

            ' Define Gradient Stops for Hydrographs
            DarkColorGS1.Color = Colors.LightGray
            ' Dark edges with a light band between 0.4 and 0.6 give a rounded, cylinder-like
            ' shading.
            DarkColorGS1.Offset = 0.0
            LightColorGS1.Color = Colors.WhiteSmoke
            LightColorGS1.Offset = 0.4
            LightColorGS2.Color = Colors.WhiteSmoke
            LightColorGS2.Offset = 0.6
            DarkColorGS2.Color = Colors.LightGray
            DarkColorGS2.Offset = 1.0

            ' Define Gradient Stops for Inflow Hydrographs
            InLightColorGS1.Color = Colors.WhiteSmoke
            ' Both middle stops sit at 0.5, so the shading is light at the edges and darkest at
            ' the centre line.
            InLightColorGS1.Offset = 0.0
            InDarkColorGS1.Color = Colors.LightGray
            InDarkColorGS1.Offset = 0.5
            InDarkColorGS2.Color = Colors.LightGray
            InDarkColorGS2.Offset = 0.5
            InLightColorGS2.Color = Colors.WhiteSmoke
            InLightColorGS2.Offset = 1.0


            ' Set riser pipe linear gradient
            RiserBrush.StartPoint = New Point(0, 0)
            ' A horizontal axis from (0,0) to (1,0) shades the riser across its width; the pipe
            ' brush below uses a vertical axis from bottom to top instead.
            RiserBrush.EndPoint = New Point(1, 0)
            RiserBrush.GradientStops.Add(DarkColorGS1)
            RiserBrush.GradientStops.Add(LightColorGS1)
            RiserBrush.GradientStops.Add(LightColorGS2)
            RiserBrush.GradientStops.Add(DarkColorGS2)
            ' A frozen brush can no longer be changed, so any later styling change needs a new
            ' brush.
            RiserBrush.Freeze()

            ' Set pipe linear gradient
            PipeBrush.StartPoint = New Point(0, 1)
            PipeBrush.EndPoint = New Point(0, 0)
            PipeBrush.GradientStops.Add(DarkColorGS1)
            PipeBrush.GradientStops.Add(LightColorGS1)
            PipeBrush.GradientStops.Add(LightColorGS2)
            PipeBrush.GradientStops.Add(DarkColorGS2)
            PipeBrush.Freeze()

            ' drainage system
            ChamberColor.Color = Colors.DarkSlateGray

            ' Steel Bar Cylindrical Colors and Offsets
            BarBrush.StartPoint = New Point(0, 1)
            BarBrush.EndPoint = New Point(0, 0)
            MetalDarkColor1.Color = Colors.DarkSlateGray
            MetalLightColor1.Color = Colors.LightSlateGray
            MetalLightColor2.Color = Colors.LightSlateGray
            MetalDarkColor2.Color = Colors.DarkSlateGray
            ' The same 0.4 to 0.6 highlight band as the riser stops, in slate colors, for the
            ' horizontal steel bars.
            MetalDarkColor1.Offset = 0.0
            MetalLightColor1.Offset = 0.4
            MetalLightColor2.Offset = 0.6
            MetalDarkColor2.Offset = 1.0

            ' Add Gradient Stops to Bar Brush
            BarBrush.GradientStops.Add(MetalDarkColor1)
            BarBrush.GradientStops.Add(MetalLightColor1)
            BarBrush.GradientStops.Add(MetalLightColor2)
            BarBrush.GradientStops.Add(MetalDarkColor2)
            BarBrush.Freeze()

            ' Vertical Bar Linear Brush
            BarBrushV.StartPoint = New Point(0, 0)
            ' Same stops as BarBrush but laid across the width, for vertical bars.
            BarBrushV.EndPoint = New Point(1, 0)
            BarBrushV.GradientStops.Add(MetalDarkColor1)
            BarBrushV.GradientStops.Add(MetalLightColor1)
            BarBrushV.GradientStops.Add(MetalLightColor2)
            BarBrushV.GradientStops.Add(MetalDarkColor2)
            BarBrushV.Freeze()

            ' UriSource must be set between BeginInit and EndInit; EndInit loads the image from
            ' the relative resource path.
            SCSImage.BeginInit()
            SCSImage.UriSource = New Uri("/Images/SCS-100.png", UriKind.RelativeOrAbsolute)
            SCSImage.EndInit()

            ManualImage.BeginInit()
            ManualImage.UriSource = New Uri("/Images/ManualHyd-100.png", UriKind.RelativeOrAbsolute)
            ManualImage.EndInit()

            RatImage.BeginInit()
            RatImage.UriSource = New Uri("/Images/Rational-100.png", UriKind.RelativeOrAbsolute)
            RatImage.EndInit()

            MalcomImage.BeginInit()
            MalcomImage.UriSource = New Uri("/Images/Malcom-100.png", UriKind.RelativeOrAbsolute)
            MalcomImage.EndInit()

            AddImage.BeginInit()
            AddImage.UriSource = New Uri("/Images/Junct-64.png", UriKind.RelativeOrAbsolute)
            AddImage.EndInit()

            ReachImage.BeginInit()
            ReachImage.UriSource = New Uri("/Images/Creek-64.png", UriKind.RelativeOrAbsolute)
            ReachImage.EndInit()

            PondImage.BeginInit()
            PondImage.UriSource = New Uri("/Images/Waterfall-64.png", UriKind.RelativeOrAbsolute)
            PondImage.EndInit()

            Divert1Image.BeginInit()
            Divert1Image.UriSource = New Uri("/Images/Divert-64.png", UriKind.RelativeOrAbsolute)
            Divert1Image.EndInit()

            ' Both diversion images load the same file, so they look identical and differ only as
            ' separate objects.
            Divert2Image.BeginInit()
            Divert2Image.UriSource = New Uri("/Images/Divert-64.png", UriKind.RelativeOrAbsolute)
            Divert2Image.EndInit()

            ' Clear out GridTable
            GridTable.ItemsSource = Nothing
            GridTable.RowHeaders.Rows.Clear()
            GridTable.ColumnHeaders.Columns.Clear()
            GridTable.Rows.Clear()
            GridTable.Columns.Clear()

            ' Set Initial Columns
            For X = 1 To 12
                ' Twelve data columns are created here; BuildTableGrid depends on these columns
                ' and rows already existing.
                GridTable.Columns.Add(New Column)
            Next

            'Add Column Header Row
            GridTable.ColumnHeaders.Rows.Add(New Row)

            ' Add Data rows, set row heights
            For X = 1 To MaxHyd
                GridTable.Rows.Add(New Row)
                ' Rows are zero-based, so row X-1 is the one just added; every data row is 28
                ' pixels high.
                GridTable.Rows(X - 1).Height = 28
            Next

            BuildTableGrid()

            ChartGrid.ItemsSource = Nothing
            ChartGrid.RowHeaders.Rows.Clear()
            ChartGrid.ColumnHeaders.Columns.Clear()
            ChartGrid.Rows.Clear()
            ChartGrid.Columns.Clear()

            ChartGrid.ColumnHeaders.Rows.Add(New Row)
            ChartGrid.ColumnHeaders.Rows.Add(New Row)

            RatModTable.ItemsSource = Nothing
            RatModTable.RowHeaders.Rows.Clear()
            RatModTable.ColumnHeaders.Columns.Clear()
            RatModTable.Rows.Clear()
            RatModTable.Columns.Clear()

            ' Add Columns
            For X = 1 To 2
                RatModTable.Columns.Add(New Column)
            Next

            ' Add Header with Flood Frequencies (year events)
            RatModTable.ColumnHeaders.Rows(0).Height = 30
            RatModTable.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            RatModTable.ColumnHeaders.Rows(0).FontFamily = New Windows.Media.FontFamily("Arial Bold")

            ' One row per active storm index from 1 to Idf; for example, with Idf = 6 and three
            ' entries of ActiveP true, the table gets three rows.
            For X = 1 To Idf
                If ActiveP(X) = True Then
                    RatModTable.Rows.Add(New Row)
                End If
            Next

            RatTableBorder.Visibility = Visibility.Hidden

            ' Setup Rational Method Rain Data Table
            SetupRatModTable()

            ModRatTrialsChk.ToolTip = "Plots hydrograph trials when checked" & vbCr & vbCr & "Click on output table rows to view"

            SetupYearRadButs()

            ' Update DS storm combobox list (in case of new project created from welcome screen with double-clicked MRF) 
            RefreshDesStormCombo()

            GetNextHydrograph()

            C1ChartButLeg.IsChecked = ChartLegendOn

            'Update Recent Projects List (to reflect recent program activity)

            RecentProjList.Items(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
            ' Indexed assignment replaces existing items and does not add new ones, so
            ' RecentProjList must already hold five entries; only the file name part of each saved
            ' path is shown.
            RecentProjList.Items(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
            RecentProjList.Items(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
            RecentProjList.Items(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
            RecentProjList.Items(0) = Path.GetFileName(My.Settings.MrfFilePath0.ToString)

            'Set up Main Results Table
            GridQuickResults.ItemsSource = Nothing
            GridQuickResults.RowHeaders.Rows.Clear()
            GridQuickResults.ColumnHeaders.Columns.Clear()
            GridQuickResults.Rows.Clear()
            GridQuickResults.Columns.Clear()

            ' Add Columns
            For X = 1 To 3
                GridQuickResults.Columns.Add(New Column)
            Next

            'Add Column Header Row, set row height
            GridQuickResults.ColumnHeaders.Rows.Add(New Row)
            GridQuickResults.ColumnHeaders.Rows(0).Height = 28
            GridQuickResults.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            GridQuickResults.ColumnHeaders.Rows(0).FontFamily = New Windows.Media.FontFamily("Arial Bold")
            GridQuickResults.ColumnHeaders.Rows(0).AllowMerging = True
            ' All three header cells hold the same text so that merging shows them as one caption
            ' spanning the columns.
            GridQuickResults.ColumnHeaders(0, 0) = "Quick Results"
            GridQuickResults.ColumnHeaders(0, 1) = "Quick Results"
            GridQuickResults.ColumnHeaders(0, 2) = "Quick Results"
            ' Merging needs both the header row's AllowMerging and this grid-level setting; either
            ' one alone does not merge.
            GridQuickResults.AllowMerging = AllowMerging.ColumnHeaders

            ' set row header column width
            With GridQuickResults.RowHeaders
                .Columns(0).Width = New GridLength(58)
                .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            End With

            For X = 0 To 2
                GridQuickResults.Columns(X).Width = New GridLength(65)
                GridQuickResults.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
            Next

            ' Set up Main Results Table
            SetupQuickResultsGrid()

            ' Set up FP Opt Table
            FPOptGrid.ItemsSource = Nothing
            FPOptGrid.RowHeaders.Rows.Clear()
            FPOptGrid.ColumnHeaders.Columns.Clear()
            FPOptGrid.Rows.Clear()
            FPOptGrid.Columns.Clear()

            ' Add Columns
            FPOptGrid.Columns.Add(New Column)

            'Add Column Header Row, set row height
            FPOptGrid.ColumnHeaders.Rows.Add(New Row)
            FPOptGrid.ColumnHeaders.Rows(0).Height = 28
            FPOptGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            FPOptGrid.ColumnHeaders.Rows(0).FontFamily = New Windows.Media.FontFamily("Arial Bold")
            FPOptGrid.ColumnHeaders.Rows(0).AllowMerging = True
            FPOptGrid.ColumnHeaders(0, 0) = "Fixed Tailwater"
            FPOptGrid.AllowMerging = AllowMerging.ColumnHeaders

            ' set row header column width
            With FPOptGrid.RowHeaders
                .Columns(0).Width = New GridLength(90)
                .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            End With

            FPOptGrid.Columns(0).Width = New GridLength(120)
            FPOptGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center

            ' Set up Main FPOpt Result Table
            SetupFPOptGrid()

            Dim intGridsize As Integer

            SnaptoGridCheck.IsChecked = My.Settings.SnapToGrid
            ' The saved grid size is an index into the combo box list, not a size; any value above
            ' the item count is reduced to the count before it is selected.
            intGridsize = My.Settings.GridSize

            If intGridsize > GridSizecmb.Items.Count Then
                intGridsize = GridSizecmb.Items.Count
            End If

            GridSizecmb.SelectedIndex = intGridsize

            ' Val reads the leading number of the selected text, for example "20" gives 20, and
            ' gives 0 when the text does not start with a number.
            gridsize = Val(GridSizecmb.Text)
            ShowGridCheck.IsChecked = My.Settings.ShowGrid

            ' The grid is drawn only when the saved setting is on.
            If ShowGridCheck.IsChecked Then DrawGrid()

            ' The plot canvas takes the charts area minus the side panel's rendered width, which
            ' is also only known after layout.
            CanvasPlPr.Height = ChartsGrid.ActualHeight
            CanvasPlPr.Width = ChartsGrid.ActualWidth - StackPanelCh.ActualWidth

            ' A project file that started the program is opened once the window is set up.
            OpenFromFileAssoc()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
