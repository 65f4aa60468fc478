' Sets up the main window at startup and asks to save the project before leaving. The constructor
' restores the saved window size and position from settings, or falls back to a size based on the
' screen work area. After the content renders, the registration and subscription expiry checks
' run. The Loaded handler then reads unit settings, runs Startup, builds the shared drawing
' brushes, fills the recent-project list and resets the four FlexGrids before their Setup methods
' run. SetWindowTitle is called after each step that can change the project name, registration or
' units, so the title stays current.
Imports System.ComponentModel
Imports C1.WPF.FlexGrid
Imports System.Windows.Markup
Imports C1.WPF.C1Chart
Imports System.Windows.Media
Imports System.IO
Imports System.Deployment.Application
Imports Microsoft.Win32
Imports System.Windows.Media.Media3D
Imports C1.WPF
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.C1Chart.Extended

Partial Public Class MainWindow
    Inherits Window

    Dim ExitFromMenu As Boolean = False
    Dim LetsCancel As Boolean = False
    Dim TrialLimit As Integer = 20

    ''' <summary>
    ''' Read once when the window object is built, so the fallback layout in the constructor uses
    ''' the work area at that moment.
    ''' </summary>
    Dim WorkHt As Double = SystemParameters.WorkArea.Height
    Dim WorkWd As Double = SystemParameters.WorkArea.Width

    Dim CopyCulvNo As Integer = 0
    Dim CopyChNo As Integer = 0

    Dim HGLBrush As New SolidColorBrush(Color.FromRgb(37, 141, 218))
    Dim LineDashArray As New DoubleCollection
    Dim CulvBrush As New LinearGradientBrush
    Dim CulvMetalBrush As New LinearGradientBrush
    Dim ArchCulvBrush As New LinearGradientBrush
    Dim EmbankBrush As New LinearGradientBrush
    Dim EmbankBrushSec As New LinearGradientBrush
    Dim EmbBrushLt As New LinearGradientBrush
    Dim EmbBrushRt As New LinearGradientBrush
    ' Culv View
    Dim PavementColor As New SolidColorBrush
    Dim DarkColorEx1 As New GradientStop
    Dim LightColorEx1 As New GradientStop
    Dim LineColor As New SolidColorBrush(ColorConverter.ConvertFromString("#FF293955"))
    Dim EmbankColor As New SolidColorBrush
    Dim CulvWallColor As New SolidColorBrush
    ''' <summary>
    ''' These gradient stops are shared: the Loaded handler adds some of them to more than one
    ''' brush, so their colours and offsets must be set before the first brush holding them is
    ''' frozen.
    ''' </summary>
    Dim DarkColorGS1 As New GradientStop, LightColorGS1 As New GradientStop, LightColorGS2 As New GradientStop, DarkColorGS2 As New GradientStop
    Dim DarkColorArch As New GradientStop
    Dim MetalDarkColor1 As New GradientStop, MetalLightColor1 As New GradientStop, MetalLightColor2 As New GradientStop, MetalDarkColor2 As New GradientStop
    Dim DarkGreenColor As New GradientStop, YellowGreenColor As New GradientStop

    ' Combo boxes

    Private WithEvents CulvShape As New ComboBox
    ''' <summary>
    ''' WithEvents lets Handles clauses on other methods of this class attach to these controls,
    ''' which are created in code rather than declared in the window markup.
    ''' </summary>
    Private WithEvents CulvNv As New ComboBox
    Private WithEvents CulvInlet As New ComboBox
    Private WithEvents CulvTw As New ComboBox
    Private WithEvents DischargeMethodBox As New ComboBox
    Private WithEvents CulvScour As New ComboBox
    Private WithEvents CulvUserDefQ As New Button
    Private WithEvents CulvTopType As New ComboBox
    Private WithEvents CulvVariedTopBut As New Button
    Private WithEvents ChShape As New ComboBox
    Private WithEvents ChStaEl As New Button
    Private WithEvents ChMethodcmb As New ComboBox
    Private WithEvents ChUserDefQ As New Button


    Dim BeginX As Integer = 0
    Dim YTicks As Integer = 5

    Dim Prof3DOn As Boolean = True

    Dim PipeWallThickness As Single = 1.1
    Dim DepthOfEmbed As Single = 0.0
    Dim CanvasRatio As Single = 1.3
    Dim MousePoint As New Point
    Dim IsPanning As Boolean = False
    Dim ImZooming As Boolean = False
    Dim ApronSectionView As Boolean = True


    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try

            Dim SavedRect As Rect = My.MySettings.Default.WindowPosition
            ' A saved rectangle counts as usable if either its width or its height is positive;
            ' one with zero width and zero height falls through to the default layout.
            If SavedRect.Width > 0 Or SavedRect.Height > 0 Then
                Top = SavedRect.Top
                Left = SavedRect.Left
                ' The saved size is applied only when the window is not sizing itself to its
                ' content, but the saved position is always applied.
                If Me.SizeToContent = Windows.SizeToContent.Manual Then
                    Width = SavedRect.Width
                    Height = SavedRect.Height
                End If
            Else
                ' Default layout, for example on a 1920 by 1040 work area: width 1728, height 988,
                ' left 96, top 23.4.
                Width = WorkWd * 0.9
                Height = WorkHt * 0.95
                Left = (WorkWd - Width) * 0.5
                Top = (WorkHt - Height) * 0.45
                Me.WindowState = Windows.WindowState.Normal
                Me.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
            End If

        Catch ex As Exception
            ' Any failure while reading the saved position leads to the same default layout as
            ' having no saved size.
            Width = WorkWd * 0.9
            Height = WorkHt * 0.95
            Left = (WorkWd - Width) * 0.5
            Top = (WorkHt - Height) * 0.45
            Me.WindowState = Windows.WindowState.Normal
            Me.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
        End Try


        SetWindowTitle()


    End Sub

    Private Sub SetWindowTitle()

        ' Example: with an empty ProjTitle and no file name, an unregistered copy in U.S. units
        ' ends up as "New Project", the fixed product text and AppVersion, then "- Trial Version -
        ' U.S. Customary Units".
        If ProjTitle = "" Then ProjTitle = "New Project"
        If CSTFilename = "" Then
            Title = ProjTitle & " - Culvert Studio 2023 " & AppVersion
        Else
            Title = CSTFilename & " - Culvert Studio 2023 " & AppVersion
        End If

        If Not My.Settings.IsReg Then
            Title &= " - Trial Version"
        End If
        If GoMetric Then
            Title &= " - Metric Units"
        Else
            Title &= " - U.S. Customary Units"
        End If
    End Sub

    Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

        Try
            ' The registration dialog opens only after the content has rendered, so it appears
            ' over a visible main window; the title is refreshed at once if the dialog registers
            ' the copy.
            If Not My.Settings.IsReg Then
                Dim R As New Register
                R.ShowDialog()
                If My.Settings.IsReg Then SetWindowTitle()
            End If

            ' Subscription serials, those starting with "Sub", get a seven-day grace period after
            ' ExpDate before a license check is made.
            If My.Settings.SerialNumber.StartsWith("Sub") And My.Settings.IsReg Then
                Dim TodayDate As Date = DateTime.Now.ToString("u")
                Select Case DateTime.Compare(TodayDate.Date, My.Settings.ExpDate.Date)
                    Case Is <= 0
                        'Do nothing
                    Case Is > 0
                        If (TodayDate.Date - My.Settings.ExpDate.Date).Days > 7 Then
                            ActivateEDDProduct("License Check", My.Settings.SerialNumber)
                            ' TodayDate does not change here, so this repeated test clears IsReg
                            ' only if ExpDate still lies more than seven days in the past after
                            ' the activation call.
                            If (TodayDate.Date - My.Settings.ExpDate.Date).Days > 7 Then
                                My.Settings.IsReg = False
                                My.Settings.Save()
                            End If
                        End If
                End Select

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Runs even when the checks above throw, so the title shows the final registration state.
        SetWindowTitle()

    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        Dim RibbonGrid As Grid = VisualTreeHelper.GetChild(Ribbon, 0)
        If RibbonGrid IsNot DBNull.Value Then
            ' Setting the first row of the ribbon's root grid to zero height hides that row.
            RibbonGrid.RowDefinitions(0).Height = New GridLength(0)
        End If

        ' Units and the exit loss coefficient are read from settings before InitializeUnits and
        ' Startup run, so both see the saved values.
        GoMetric = My.Settings.GoMetric
        CheckHGLCulv.IsChecked = My.Settings.HGLCulv
        ExLossC = My.Settings.ExitLossCoeff
        InitializeUnits()
        Startup()

        ' The sample project is loaded only for unregistered copies that use U.S. units.
        If Not My.Settings.IsReg And Not GoMetric Then Call LoadSampleProjectData()

        SetWindowTitle()

        ' Adds the values 4 and 2 as the pattern held for dashed lines.
        LineDashArray.Add(4)
        LineDashArray.Add(2)

        'Culvert Brush
        CulvBrush.StartPoint = New Point(0, 1)
        CulvBrush.EndPoint = New Point(0, 0)
        DarkColorGS1.Color = Colors.LightGray
        DarkColorGS1.Offset = 0.0
        CulvBrush.GradientStops.Add(DarkColorGS1)
        LightColorGS1.Color = Colors.WhiteSmoke
        LightColorGS1.Offset = 0.4
        CulvBrush.GradientStops.Add(LightColorGS1)
        LightColorGS2.Color = Colors.WhiteSmoke
        LightColorGS2.Offset = 0.6
        CulvBrush.GradientStops.Add(LightColorGS2)
        DarkColorGS2.Color = Colors.LightGray
        DarkColorGS2.Offset = 1.0
        CulvBrush.GradientStops.Add(DarkColorGS2)

        ' Freezing makes the brush and its stops read-only; changing any of those stops
        ' afterwards, including through the shared fields, would throw.
        CulvBrush.Freeze()
        'Arch Culvert Brush
        DarkColorArch.Color = Colors.Gray
        DarkColorArch.Offset = 0.0
        ArchCulvBrush.StartPoint = New Point(0, 1)
        ArchCulvBrush.EndPoint = New Point(0, 0)
        ' LightColorGS1 is already frozen by CulvBrush and keeps offset 0.4, so this brush shades
        ' from grey at the bottom up to the light colour at 0.4 and stays solid light above it.
        ArchCulvBrush.GradientStops.Add(LightColorGS1)
        ArchCulvBrush.GradientStops.Add(DarkColorArch)
        ArchCulvBrush.Freeze()
        'Embankment Brush - gradient of yellows
        EmbankColor.Color = Color.FromRgb(160, 80, 20)
        PavementColor.Color = Color.FromRgb(79, 79, 79)
        CulvMetalBrush.StartPoint = New Point(0, 1)
        CulvMetalBrush.EndPoint = New Point(0, 0)
        MetalDarkColor1.Color = Colors.DarkSlateGray
        MetalLightColor1.Color = Colors.LightSlateGray
        MetalLightColor2.Color = Colors.LightSlateGray
        MetalDarkColor2.Color = Colors.DarkSlateGray
        MetalDarkColor1.Offset = 0.0
        MetalLightColor1.Offset = 0.4
        MetalLightColor2.Offset = 0.6
        MetalDarkColor2.Offset = 1.0
        CulvMetalBrush.GradientStops.Add(MetalDarkColor1)
        CulvMetalBrush.GradientStops.Add(MetalLightColor1)
        CulvMetalBrush.GradientStops.Add(MetalLightColor2)
        CulvMetalBrush.GradientStops.Add(MetalDarkColor2)
        CulvMetalBrush.Freeze()

        DarkColorEx1.Color = Color.FromRgb(218, 155, 32)
        DarkColorEx1.Offset = 0.0
        LightColorEx1.Color = Color.FromRgb(218, 185, 32)
        LightColorEx1.Offset = 1.0
        EmbankBrush.StartPoint = New Point(0, 0)
        EmbankBrush.EndPoint = New Point(0, 1)
        EmbankBrush.GradientStops.Add(DarkColorEx1)
        EmbankBrush.GradientStops.Add(LightColorEx1)
        EmbankBrush.Freeze()

        YellowGreenColor.Color = Colors.YellowGreen
        YellowGreenColor.Offset = 0.0
        DarkGreenColor.Color = Colors.DarkGreen
        DarkGreenColor.Offset = 1.0
        EmbankBrushSec.StartPoint = New Point(0, 0)
        EmbankBrushSec.EndPoint = New Point(0, 1)
        ' Offsets, not the order of adding, set the layout: yellow-green (offset 0) lies at the
        ' top and dark green (offset 1) at the bottom.
        EmbankBrushSec.GradientStops.Add(DarkGreenColor)
        EmbankBrushSec.GradientStops.Add(YellowGreenColor)
        EmbankBrushSec.Freeze()

        ' Running from right to left puts yellow-green at the right and dark green at the left;
        ' EmbBrushRt below mirrors this.
        EmbBrushLt.StartPoint = New Point(1, 0.5)
        EmbBrushLt.EndPoint = New Point(0, 0.5)
        EmbBrushLt.GradientStops.Add(DarkGreenColor)
        EmbBrushLt.GradientStops.Add(YellowGreenColor)
        EmbBrushLt.Freeze()
        EmbBrushRt.StartPoint = New Point(0, 0.5)
        EmbBrushRt.EndPoint = New Point(1, 0.5)
        EmbBrushRt.GradientStops.Add(DarkGreenColor)
        EmbBrushRt.GradientStops.Add(YellowGreenColor)
        EmbBrushRt.Freeze()

        ' Only the file name of each saved path is shown; the list must already hold at least five
        ' items, because indexing a missing item throws.
        RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
        RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
        RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
        RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
        RecentProjList.Items(0) = System.IO.Path.GetFileName(My.Settings.MrfFilePath0.ToString)

        CulvInputGrid.ItemsSource = Nothing
        CulvInputGrid.RowHeaders.Rows.Clear()
        CulvInputGrid.ColumnHeaders.Columns.Clear()
        CulvInputGrid.Rows.Clear()
        CulvInputGrid.Columns.Clear()
        CulvInputGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        ' Giving the cursor the grid's own background hides the highlight on the current cell.
        CulvInputGrid.CursorBackground = CulvInputGrid.Background
        SetupCulvInputGrid()

        CulvOutputGrid.ItemsSource = Nothing
        CulvOutputGrid.RowHeaders.Rows.Clear()
        CulvOutputGrid.ColumnHeaders.Columns.Clear()
        CulvOutputGrid.Rows.Clear()
        CulvOutputGrid.Columns.Clear()
        ' The culvert output grid gets 22 columns and two added header rows before
        ' SetupCulvOutputGrid fills them.
        For ItemIndex = 1 To 22
            CulvOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next
        CulvOutputGrid.ColumnHeaders.Rows.Add(New C1.WPF.FlexGrid.Row)
        CulvOutputGrid.ColumnHeaders.Rows.Add(New C1.WPF.FlexGrid.Row)
        SetupCulvOutputGrid()

        ChInputGrid.ItemsSource = Nothing
        ChInputGrid.RowHeaders.Rows.Clear()
        ChInputGrid.ColumnHeaders.Columns.Clear()
        ChInputGrid.Rows.Clear()
        ChInputGrid.Columns.Clear()
        ChInputGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        ChInputGrid.CursorBackground = ChInputGrid.Background
        SetupChannelInputGrid()
        ChOutputGrid.ItemsSource = Nothing
        ChOutputGrid.RowHeaders.Rows.Clear()
        ChOutputGrid.ColumnHeaders.Columns.Clear()
        ChOutputGrid.Rows.Clear()
        ChOutputGrid.Columns.Clear()
        ' The channel output grid gets nine columns and one added header row.
        For ItemIndex = 1 To 9
            ChOutputGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next
        ChOutputGrid.ColumnHeaders.Rows.Add(New C1.WPF.FlexGrid.Row)
        SetupChOutputGrid()


    End Sub

    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs) Handles MenuExit.Click
        ' The flag is set before Close is called, so it is already true for anything that runs
        ' while the window closes.
        ExitFromMenu = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Asks about saving only when INeedSaved is set; answering No leaves the project unsaved and
    ''' returns.
    ''' </summary>
    Public Sub SaveProjectDialog()

        If INeedSaved = True Then

            If CSTFilename <> "" Then
                Msg = "Do you want to save changes to " & CSTFilename & "?"
            Else
                Msg = "Do you want to save this project?"
            End If

            ' MessageBoxResult Yes and No have the same numeric values as vbYes and vbNo, so these
            ' cases match.
            Select Case MessageBox.Show(Msg, "Culvert Studio", MessageBoxButton.YesNo, MessageBoxImage.Question)
                Case vbNo
                Case vbYes
                    ' An unregistered copy gets the registration dialog instead of a save, and
                    ' nothing is saved here afterwards.
                    If Not My.Settings.IsReg Then
                        Dim R As New Register
                        R.ShowDialog()
                    Else

                        ' A project with both a file name and a path is saved in place; otherwise
                        ' the save dialog asks where to put it.
                        If CSTFilename <> Nothing And CSTFilePath <> Nothing Then
                            SaveProjectFile()
                        Else
                            SaveDialog()
                        End If
                    End If
            End Select

        End If


    End Sub

End Class
