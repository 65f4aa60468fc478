' Handles the main window's lifecycle and mouse work on the plan canvas. The constructor restores
' the saved window bounds. Loaded sizes the canvas, calls StartUp and builds the shared brushes,
' icon bitmaps and grid layouts. ContentRendered then checks the licence through LexActivator, and
' Activated rebuilds the title and status bar through Initialize. Closing confirms, runs
' SaveProjectDialog (which can veto through LetsCancel) and then saves settings. MouseDown decides
' whether MouseMove drags a hydrograph image or stretches a selection rectangle; the two handlers
' share ImHit, DragSelector, Result, HNo, OffsetX/OffsetY and the anchor MouseX/MouseY.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports System.Xml.Serialization
Imports System.IO
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports C1.WPF.FlexGrid
Imports System.ComponentModel
Imports VeldaTix.Cryptlex


Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' When true, Closing skips its Yes/No confirmation prompt.
    ''' </summary>
    Public ExitFromMenu As Boolean = False
    ''' <summary>
    ''' Read and cleared by Closing after SaveProjectDialog; true keeps the window open.
    ''' </summary>
    Public LetsCancel As Boolean = False
    Dim TrialLimit As Integer = 20
    ''' <summary>
    ''' Desktop work area size, used as the default window size when no saved position exists.
    ''' </summary>
    Dim WorkHt As Double = SystemParameters.WorkArea.Height
    Dim WorkWd As Double = SystemParameters.WorkArea.Width
    Public ChartVolOn As Boolean = False
    Public ElvTOn As Boolean = False
    Public ChartGridOn As Boolean = False
    Dim labelContent As String = "Label"
    ''' <summary>
    ''' Icon size in pixels; used to convert between an image's top-left corner and the centre point
    ''' kept in XCoord/YCoord.
    ''' </summary>
    Dim IconWid As Integer = 48
    Dim IconHt As Integer = 48
    Dim IconPath As New Windows.Shapes.Path
    Dim ModelHasBeenModified As Boolean = False
    Dim BaseX As Single = 0
    Dim BaseY As Single = 0
    ''' <summary>
    ''' Last mouse position relative to Canvas1.
    ''' </summary>
    Dim MousePoint As Point = New Point
    ''' <summary>
    ''' Set by MouseMove once an image drag starts; while it is true, MouseDown does not call
    ''' GetNextHydrograph.
    ''' </summary>
    Dim IsDragging As Boolean = False
    ''' <summary>
    ''' Anchor corner of the selection rectangle, fixed at MouseDown.
    ''' </summary>
    Dim MouseX As Double = 0.0
    Dim MouseY As Double = 0.0
    ''' <summary>
    ''' True after a MouseDown on empty canvas, so MouseMove resizes SelRectDrag instead of moving
    ''' an image.
    ''' </summary>
    Dim DragSelector As Boolean = False
    ''' <summary>
    ''' True after a MouseDown on an Image, so MouseMove drags Result.VisualHit.
    ''' </summary>
    Dim ImHit As Boolean = False
    ''' <summary>
    ''' Icon bitmaps, loaded from application resources in MainWindow_Loaded.
    ''' </summary>
    Dim SCSImage As New Imaging.BitmapImage
    Dim SBUHImage As New Imaging.BitmapImage
    Dim RatImage As New Imaging.BitmapImage
    Dim ManualImage As New Imaging.BitmapImage
    Dim AddImage As New Imaging.BitmapImage
    Dim ReachImage As New Imaging.BitmapImage
    Dim PondImage As New Imaging.BitmapImage
    Dim Divert1Image As New Imaging.BitmapImage
    Dim Divert2Image As New Imaging.BitmapImage
    Dim DXFPath As New Windows.Shapes.Path

    ''' <summary>
    ''' Runs on every activation, so the title and status bar are rebuilt each time the window
    ''' regains focus.
    ''' </summary>
    Private Sub MainWindow_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Initialize()
    End Sub

    ''' <summary>
    ''' Rebuilds the title from scratch each call, e.g. "New Project - VeldaTix 2017 " &amp;
    ''' AppVersion &amp; " - Trial Version - U.S. Customary Units"; the licence name is added only
    ''' for a registered copy with a non-empty License.
    ''' </summary>
    Public Sub Initialize()
        ' In VB a string compared with Nothing also matches an empty string, so an empty filename
        ' also gives the new-project title.
        If HysFilename = Nothing Then
            Title = "New Project - VeldaTix 2017 "
        Else
            Title = HysFilename & " - VeldaTix 2017 "
        End If
        Title &= AppVersion
        ' A registered copy with an empty License gets neither suffix.
        If Not My.Settings.IsReg Then
            Title &= " - Trial Version"
        ElseIf My.Settings.License <> "" Then
            Title = Title & " - " & My.Settings.License
        End If
        If GoMetric Then
            Title &= " - Metric Units"
        Else
            Title &= " - U.S. Customary Units"
        End If
        StatusBarBGImageName.Text = BGImageFilename
        StatusBarPrecipName.Text = PrecipFilename
        StatusBarIDFName.Text = IdfFilename
        StatusBarCustomName.Text = CustomStormFilename
        TIntText.Text = "Time Interval = " & Dur.ToString() & " min"
        ' The storm text is only refreshed once the window has loaded. The first storm with
        ' ActiveStorm set wins; with none, the previous text stays. Example: StmDur 24 gives "...
        ' - 24hr".
        If Me.IsLoaded Then
            For X = 1 To NoStorms
                If ActiveStorm(X) Then
                    StatusBarActiveStorm.Text = "Rainfall:  " & DistName(X) & " - " & Format(StmDur(X), "#0") & "hr"
                    Exit For
                End If
            Next
        End If
        ' Hides the drag rectangle and all six selection markers.
        SelRectDrag.Visibility = Visibility.Hidden
        SelRect1.Visibility = Visibility.Hidden
        SelRect2.Visibility = Visibility.Hidden
        SelRect3.Visibility = Visibility.Hidden
        SelRect4.Visibility = Visibility.Hidden
        SelRect5.Visibility = Visibility.Hidden
        SelRect6.Visibility = Visibility.Hidden
    End Sub

    Private Sub MainWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The prompt is shown only for closes that did not come from the menu; choosing No cancels
        ' the close.
        If Not ExitFromMenu Then
            Dim Answer As Object = MessageBox.Show("Exit VeldaTix?", "Close VeldaTix", MessageBoxButton.YesNo, MessageBoxImage.Question)
            ' Answer holds the boxed MessageBoxResult; Yes simply falls through.
            Select Case Answer
                Case MessageBoxResult.No
                    e.Cancel = True
                    Exit Sub
                Case MessageBoxResult.Yes
            End Select
        End If
        ' SaveProjectDialog runs on every close that gets this far and signals a cancel by setting
        ' LetsCancel.
        SaveProjectDialog()
        If LetsCancel Then
            ' Reset so the next close attempt starts fresh.
            LetsCancel = False
            e.Cancel = True
        Else
            My.Settings.ShowPlanLabelsSetting = ShowPlanLabels
            My.Settings.ChartLegendOnSetting = ChartLegendOn
            ' RestoreBounds holds the normal-state bounds even when the window is maximised or
            ' minimised; the constructor reads them back.
            My.Settings.WindowPosition = RestoreBounds
            My.Settings.TISetting = DefaultTimeInterval
            My.Settings.ShapeFactorSetting = ShapeFactor
            My.Settings.DefaultnValueSetting = DefaultnValue
            My.Settings.DefaultOrificeCoeffSetting = DefaultOrificeCoeff
            My.Settings.DefaultWeirCoeffSetting = DefaultWeirCoeff
            My.Settings.Save()
            ' Ends the whole application, not just this window.
            Application.Current.Shutdown()
        End If
    End Sub

    ''' <summary>
    ''' Runs after the first render, so the licence messages and the Register dialog appear over a
    ''' visible window.
    ''' </summary>
    Private Sub MainWindow_ContentRendered(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ContentRendered
        SetUpTableGrid()
        WindowState = WindowState.Normal
        Dim Status As Integer
        Dim NeedsRegistration As Boolean = False
        ' A failure here marks registration as needed, but the genuine check below still runs and
        ' can clear the flag.
        Status = LexActivator.SetVersionGUID("YOUR-VERSION-GUID", LexActivator.PermissionFlags.LA_USER)
        If Status <> 0 Then
            Msg = "Error setting version GUID: " & Status.ToString()
            MessageBox.Show(Msg, "Activation", MessageBoxButton.OK)
            NeedsRegistration = True
        End If
        ' Status 0 marks the copy registered. Statuses 2 and 4 show the expiry and grace-period
        ' messages and clear IsReg. Any other status falls back to the stored IsReg flag.
        Status = LexActivator.IsProductGenuine()
        If Status = 0 Then
            NeedsRegistration = False
            My.Settings.IsReg = True
        ElseIf Status = 2 Then
            Msg = "Product is genuinely registered, but license validity has expired!"
            MessageBox.Show(Msg, "Activation", MessageBoxButton.OK)
            NeedsRegistration = True
            My.Settings.IsReg = False
        ElseIf Status = 4 Then
            Msg = "Product is genuinely registered, but grace period is over!"
            MessageBox.Show(Msg, "Activation", MessageBoxButton.OK)
            NeedsRegistration = True
            My.Settings.IsReg = False
        Else
            If Not My.Settings.IsReg Then
                NeedsRegistration = True
            Else
                NeedsRegistration = False
            End If
        End If
        ' IsReg is forced false before the modal Register dialog, which blocks until it is closed.
        If NeedsRegistration Then
            My.Settings.IsReg = False
            Dim RegisterWindow As New Register()
            RegisterWindow.ShowDialog()
        End If
    End Sub

    Private Sub MainWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The canvas starts at the scroll viewer's current visible size.
        Canvas1.Height = ScrollViewer1.ActualHeight
        Canvas1.Width = ScrollViewer1.ActualWidth
        ' Half the margin by which a selection marker exceeds the icon, so a marker can be centred
        ' on an icon; e.g. a 60-wide marker with a 48-wide icon gives 6.
        RectOffsetX = (SelRect1.Width - IconWid) / 2
        RectOffsetY = (SelRect1.Height - IconHt) / 2
        StartUp()
        StatusBarPrecipName.Text = PrecipFilename
        StatusBarIDFName.Text = IdfFilename
        StatusBarCustomName.Text = CustomStormFilename
        StatusBarBGImageName.Text = ""
        For X = 1 To NoStorms
            If ActiveStorm(X) Then
                StatusBarActiveStorm.Text = "Rainfall:  " & DistName(X) & " - " & Format(StmDur(X), "#0") & "hr"
                Exit For
            End If
        Next

        ' pipe and riser gradients
        DarkColorGS1.Color = Colors.LightGray
        ' Dark-light-light-dark stops give a rounded, cylinder-like shading; the riser brush runs
        ' left to right and the pipe brush bottom to top.
        DarkColorGS1.Offset = 0
        LightColorGS1.Color = Colors.WhiteSmoke
        LightColorGS1.Offset = 0.4
        LightColorGS2.Color = Colors.WhiteSmoke
        LightColorGS2.Offset = 0.6
        DarkColorGS2.Color = Colors.LightGray
        DarkColorGS2.Offset = 1
        InLightColorGS1.Color = Colors.WhiteSmoke
        InLightColorGS1.Offset = 0
        InDarkColorGS1.Color = Colors.LightGray
        InDarkColorGS1.Offset = 0.5
        InDarkColorGS2.Color = Colors.LightGray
        InDarkColorGS2.Offset = 0.5
        InLightColorGS2.Color = Colors.WhiteSmoke
        InLightColorGS2.Offset = 1
        RiserBrush.StartPoint = New Point(0, 0)
        RiserBrush.EndPoint = New Point(1, 0)
        RiserBrush.GradientStops.Add(DarkColorGS1)
        RiserBrush.GradientStops.Add(LightColorGS1)
        RiserBrush.GradientStops.Add(LightColorGS2)
        RiserBrush.GradientStops.Add(DarkColorGS2)
        ' Frozen brushes can no longer be changed, so all stop values must be set before this
        ' call.
        RiserBrush.Freeze()
        PipeBrush.StartPoint = New Point(0, 1)
        PipeBrush.EndPoint = New Point(0, 0)
        PipeBrush.GradientStops.Add(DarkColorGS1)
        PipeBrush.GradientStops.Add(LightColorGS1)
        PipeBrush.GradientStops.Add(LightColorGS2)
        PipeBrush.GradientStops.Add(DarkColorGS2)
        PipeBrush.Freeze()
        ChamberColor.Color = Colors.DarkSlateGray

        ' metal bar gradients
        BarBrush.StartPoint = New Point(0, 1)
        ' Same dark-light-light-dark pattern in slate grays; BarBrush runs bottom to top and
        ' BarBrushV left to right.
        BarBrush.EndPoint = New Point(0, 0)
        MetalDarkColor1.Color = Colors.DarkSlateGray
        MetalLightColor1.Color = Colors.LightSlateGray
        MetalLightColor2.Color = Colors.LightSlateGray
        MetalDarkColor2.Color = Colors.DarkSlateGray
        MetalDarkColor1.Offset = 0
        MetalLightColor1.Offset = 0.4
        MetalLightColor2.Offset = 0.6
        MetalDarkColor2.Offset = 1
        BarBrush.GradientStops.Add(MetalDarkColor1)
        BarBrush.GradientStops.Add(MetalLightColor1)
        BarBrush.GradientStops.Add(MetalLightColor2)
        BarBrush.GradientStops.Add(MetalDarkColor2)
        BarBrush.Freeze()
        BarBrushV.StartPoint = New Point(0, 0)
        BarBrushV.EndPoint = New Point(1, 0)
        BarBrushV.GradientStops.Add(MetalDarkColor1)
        BarBrushV.GradientStops.Add(MetalLightColor1)
        BarBrushV.GradientStops.Add(MetalLightColor2)
        BarBrushV.GradientStops.Add(MetalDarkColor2)
        BarBrushV.Freeze()

        ' hydrograph icons
        SCSImage.BeginInit()
        ' UriSource may only be set between BeginInit and EndInit; the paths are relative to the
        ' application's resources. Both divert images use the same file.
        SCSImage.UriSource = New Uri("/Images/SCS-100.png", UriKind.RelativeOrAbsolute)
        SCSImage.EndInit()
        ManualImage.BeginInit()
        ManualImage.UriSource = New Uri("/Images/ManualHyd-100.png", UriKind.RelativeOrAbsolute)
        ManualImage.EndInit()
        RatImage.BeginInit()
        RatImage.UriSource = New Uri("/Images/Rational-100.png", UriKind.RelativeOrAbsolute)
        RatImage.EndInit()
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
        Divert2Image.BeginInit()
        Divert2Image.UriSource = New Uri("/Images/Divert-64.png", UriKind.RelativeOrAbsolute)
        Divert2Image.EndInit()

        ' hydrograph table grid
        GridTable.ItemsSource = Nothing
        ' ItemsSource is cleared first so the grid can be built by hand: 11 columns, one header
        ' row and one 28-pixel row per hydrograph.
        GridTable.RowHeaders.Rows.Clear()
        GridTable.ColumnHeaders.Columns.Clear()
        GridTable.Rows.Clear()
        GridTable.Columns.Clear()
        For X = 1 To 11
            GridTable.Columns.Add(New Column())
        Next
        GridTable.ColumnHeaders.Rows.Add(New Row())
        For X = 1 To MaxHyd
            GridTable.Rows.Add(New Row())
            ' Rows are zero-based while hydrograph numbers start at 1, hence X - 1.
            GridTable.Rows(X - 1).Height = "28"
        Next
        BuildTableGrid()

        ' chart data grid
        ChartGrid.ItemsSource = Nothing
        ' Only two header rows are set up here; this block adds no columns or data rows.
        ChartGrid.RowHeaders.Rows.Clear()
        ChartGrid.ColumnHeaders.Columns.Clear()
        ChartGrid.Rows.Clear()
        ChartGrid.Columns.Clear()
        ChartGrid.ColumnHeaders.Rows.Add(New Row())
        ChartGrid.ColumnHeaders.Rows.Add(New Row())

        ' rating modification table
        RatModTable.ItemsSource = Nothing
        ' Two columns and one row for each X in 1..Idf whose ActiveP flag is set.
        RatModTable.RowHeaders.Rows.Clear()
        RatModTable.ColumnHeaders.Columns.Clear()
        RatModTable.Rows.Clear()
        RatModTable.Columns.Clear()
        For X = 1 To 2
            RatModTable.Columns.Add(New Column())
        Next
        For X = 1 To Idf
            If ActiveP(X) Then RatModTable.Rows.Add(New Row())
        Next
        RatTableBorder.Visibility = Visibility.Hidden
        SetupRatModTable()
        SetupYearRadButs()
        GetNextHydrograph()
        C1ChartButLeg.IsChecked = ChartLegendOn

        ' recent projects
        RecentProjList.Items(4) = IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString())
        RecentProjList.Items(3) = IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString())
        RecentProjList.Items(2) = IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString())
        RecentProjList.Items(1) = IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString())
        RecentProjList.Items(0) = IO.Path.GetFileName(My.Settings.MrfFilePath0.ToString())

        ' quick results grid
        GridQuickResults.ItemsSource = Nothing
        ' Three 65-wide columns under one header row whose three cells hold the same text; merging
        ' column headers turns them into a single caption across the grid.
        GridQuickResults.RowHeaders.Rows.Clear()
        GridQuickResults.ColumnHeaders.Columns.Clear()
        GridQuickResults.Rows.Clear()
        GridQuickResults.Columns.Clear()
        For X = 1 To 3
            GridQuickResults.Columns.Add(New Column())
        Next
        GridQuickResults.ColumnHeaders.Rows.Add(New Row())
        GridQuickResults.ColumnHeaders.Rows(0).Height = "28"
        GridQuickResults.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        GridQuickResults.ColumnHeaders.Rows(0).FontFamily = New FontFamily("Arial Bold")
        GridQuickResults.ColumnHeaders.Rows(0).AllowMerging = True
        GridQuickResults.ColumnHeaders(0, 0) = "Quick Results"
        GridQuickResults.ColumnHeaders(0, 1) = "Quick Results"
        GridQuickResults.ColumnHeaders(0, 2) = "Quick Results"
        GridQuickResults.AllowMerging = AllowMerging.ColumnHeaders
        With GridQuickResults.RowHeaders
            .Columns(0).Width = New GridLength(58)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        End With
        For X = 0 To 2
            GridQuickResults.Columns(X).Width = New GridLength(65)
            GridQuickResults.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
        Next
        SetupQuickResultsGrid()
    End Sub

    Public Sub New()
        ' NOTICE: InitializeComponent(), so far as possible,
        '         must be the first executable statement of the MainWindow() constructor
        InitializeComponent()

        Try
            ' if the main window position is defined in user settings,
            ' then initialize the screen position with code below...
            Dim WinPosition As Rect = My.MySettings.Default.WindowPosition
            ' cache last window position and size of window
            ' for restoring on program exit
            If WinPosition.Width > 0 Or WinPosition.Height > 0 Then
                Me.Top = WinPosition.Top
                Me.Left = WinPosition.Left
                ' window width & height can only be set "if manual" sizing is used
                If SizeToContent = Windows.SizeToContent.Manual Then
                    Me.Width = WinPosition.Width
                    Me.Height = WinPosition.Height
                End If
            Else
                ' The window takes the full work area, so Left and Top both evaluate to 0 (e.g.
                ' 1920 x 1040 gives (1920 - 1920) * 0.5 = 0). CenterScreen is also set as the
                ' startup location.
                Me.Width = WorkWd
                Me.Height = WorkHt
                Me.Left = (WorkWd - Me.Width) * 0.5
                Me.Top = (WorkHt - Me.Height) * 0.5
                Me.WindowState = WindowState.Normal
                Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
            End If
        Catch ex As Exception
            ' standard window sizing...
            Me.Width = WorkWd
            Me.Height = WorkHt
            Me.Left = (WorkWd - Me.Width) * 0.5
            Me.Top = (WorkHt - Me.Height) * 0.5
            Me.WindowState = WindowState.Normal
            Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
        End Try
    End Sub

    Private Sub Canvas1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Canvas1.MouseDown
        ' Double clicks are ignored by this handler.
        If e.ClickCount >= 2 Then Exit Sub
        If Not IsDragging Then GetNextHydrograph()
        MousePoint = Mouse.GetPosition(Canvas1)

        ' Result is shared with MouseMove, which moves Result.VisualHit while dragging.
        Result = VisualTreeHelper.HitTest(Canvas1, MousePoint)

        If Result.VisualHit.GetType() = GetType(System.Windows.Controls.Image) Then
            HitImageName = Result.VisualHit.GetValue(FrameworkElement.NameProperty)
            ' The hydrograph number comes from the last three characters of the image name, e.g. a
            ' name ending in "007" gives 7. Any value outside 1..MaxHyd falls back to 1.
            HNo = Right(HitImageName, 3)
            If HNo < 1 Or HNo > MaxHyd Then HNo = 1
            ' mouse offset within clicked image
            OffsetX = MousePoint.X - Result.VisualHit.GetValue(Controls.Canvas.LeftProperty)
            OffsetY = MousePoint.Y - Result.VisualHit.GetValue(Controls.Canvas.TopProperty)
            ImHit = True
            CanvasSelectorMD()
            HydroNo.Text = "Hyd. No. = " & CStr(HNo) & " - " & HydType(HNo)
        Else
            ImHit = False
            CanvasSelectorMD()
            ' start the selection rectangle at current mouse position
            DragSelector = True
            ' The rectangle starts with zero size at the click point; MouseX/MouseY keep that
            ' corner fixed for MouseMove.
            SelRectDrag.SetValue(Controls.Canvas.LeftProperty, MousePoint.X) ' Offset lower left
            SelRectDrag.SetValue(Controls.Canvas.TopProperty, MousePoint.Y) ' Offset lower left
            SelRectDrag.Width = 0
            SelRectDrag.Height = 0
            MouseX = MousePoint.X
            MouseY = MousePoint.Y
        End If
    End Sub
    Private Sub Canvas1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Canvas1.MouseMove
        MousePoint = Mouse.GetPosition(Canvas1)
        ' CInt rounds to the nearest whole number, with halves going to the even one.
        XText.Text = "X = " & CInt(MousePoint.X)
        YText.Text = "Y = " & CInt(MousePoint.Y)

        If ImHit Then 'from canvas1 mousedown event
            ' drag selected item(s)...
            IsDragging = True
            ' get the current mouse position
            MousePoint = Mouse.GetPosition(Canvas1)
            TurnOffSelectorRect()

            ModelHasBeenModified = True

            ' New top-left = mouse minus grab offset, and the stored centre adds half the icon
            ' size. Example: mouse (200,150) with offset (30,20) gives top-left (170,130) and
            ' centre (194,154). DeltaX/DeltaY is the centre's move since the last event.
            Dim movX As Double = MousePoint.X - OffsetX
            Dim movY As Double = MousePoint.Y - OffsetY
            Result.VisualHit.SetValue(Controls.Canvas.LeftProperty, movX)
            Result.VisualHit.SetValue(Controls.Canvas.TopProperty, movY)

            Dim imOldX As Double = XCoord(HNo)
            Dim imOldY As Double = YCoord(HNo)
            XCoord(HNo) = movX + IconWid * 0.5 ' set center point coordinates
            YCoord(HNo) = movY + IconHt * 0.5 ' set center point coordinates
            Dim DeltaX As Double = XCoord(HNo) - imOldX
            Dim DeltaY As Double = YCoord(HNo) - imOldY
            DrawPlanLabels(HNo)

            Dim str As String

            ' With Shift held, every canvas image numbered above HNo moves by the same delta. Each
            ' image is placed back on its centre by subtracting half the icon size. This depends
            ' on each Image child's name ending in three digits.
            If My.Computer.Keyboard.ShiftKeyDown Then
                ' drag selected and all below to preserve interior hydrograph connections
                For Each ch In Canvas1.Children.OfType(Of Image)()
                    str = ch.GetValue(FrameworkElement.NameProperty)
                    X = Right(str, 3) ' returns hyd number from c.Name as a string padded to left with zeros to three decimal places
                    If X > HNo Then
                        XCoord(X) = XCoord(X) + DeltaX
                        YCoord(X) = YCoord(X) + DeltaY
                        Dim iXloc As Double = XCoord(X) - IconWid * 0.5
                        Dim iYloc As Double = YCoord(X) - IconHt * 0.5
                        Dim theImage As Image = ch
                        theImage.SetValue(Controls.Canvas.LeftProperty, iXloc)
                        theImage.SetValue(Controls.Canvas.TopProperty, iYloc)
                        DrawPlanLabels(X)
                    End If
                Next
            End If
            ' Connections are redrawn only after all images have moved, and the project file is
            ' marked as needing a save.
            DrawConnections()
            INeedSaved.ProjectFile = True

        ElseIf DragSelector Then

            ' assume dragging corners, create selection rectangle nodes
            Dim w As Double = MousePoint.X - MouseX
            ' Left and top take the smaller of the anchor and the mouse, so the width and height
            ' stay non-negative. Example: anchor (100,100) and mouse (60,140) give left 60, top
            ' 100 and a 40 x 40 rectangle.
            If w < 0 Then
                SelRectDrag.SetValue(Controls.Canvas.LeftProperty, MousePoint.X)
            Else
                SelRectDrag.SetValue(Controls.Canvas.LeftProperty, MouseX)
            End If
            Dim h As Double = MousePoint.Y - MouseY
            If h < 0 Then
                SelRectDrag.SetValue(Controls.Canvas.TopProperty, MousePoint.Y)
            Else
                SelRectDrag.SetValue(Controls.Canvas.TopProperty, MouseY)
            End If
            SelRectDrag.Width = Math.Abs(MousePoint.X - MouseX)
            SelRectDrag.Height = Math.Abs(MousePoint.Y - MouseY)
            SelRectDrag.Visibility = Visibility.Visible
            ' The rectangle's corners are copied to X1,Y1 (top-left) and X2,Y2 (bottom-right) as
            ' shared selection bounds.
            X1 = SelRectDrag.GetValue(Controls.Canvas.LeftProperty)
            Y1 = SelRectDrag.GetValue(Controls.Canvas.TopProperty)
            X2 = X1 + SelRectDrag.Width
            Y2 = Y1 + SelRectDrag.Height
        End If

    End Sub

End Class
