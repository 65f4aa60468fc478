Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Controls.Primitives
Imports System.IO
Imports C1.WPF
Imports System.ComponentModel.DataAnnotations
Imports System.Windows.Media.Media3D

Partial Public Class MainWindow
    Inherits System.Windows.Window

    'Coordinate points of corners of view extents

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        GoMetric = My.Settings.SettingGoMetric
        DefCContr = My.Settings.ContrCoeff
        DefCExp = My.Settings.ExpCoeff
        CR = My.Settings.ContrRatioCR
        ER = My.Settings.ExpRatioER
        SetSliders()
        StartUp()

        ' The viewport's actual size is used here because layout has run by the time Loaded fires.
        Canvas1.Height = ScrollViewer1.ActualHeight
        Canvas1.Width = ScrollViewer1.ActualWidth
        ' This is Double division, so a zero ActualHeight gives Infinity or NaN instead of raising
        ' an exception, and the yMax computed from it follows.
        CanvasSizeRatio = Canvas1.ActualWidth / Canvas1.ActualHeight

        'set vew extents to initial startup extents
        xMin = DefxMin
        xMax = DefxMax
        yMin = DefyMin
        ' yMax is derived from the canvas aspect ratio so one field unit spans the same number of
        ' pixels in x and y. For example, xMin 0, xMax 1000 and a ratio of 2 give yMax = yMin +
        ' 500.
        yMax = yMin + ((xMax - xMin) / CanvasSizeRatio)

        DrawingExtents()

        'Create translation and scale tranform variables
        'adding translation and scale allows us to use the program coordinates
        '(bottom left = 0,0, top right = max x,y) so the program is agnostic to the 
        'screen coordinates. Also the virtual x,y coordinate system works fine regardless 
        'of canvas or window size or screen resolution. So the program user works in field units
        '(ft or m), and all the translation from the field units (x, y) to screen or paper 
        'coordinates is done transparently (invisibly) by adding the translation and scaling. 
        'Pretty cool aye?
        'Add translation and scaling to the drawing as a whole
        MapTrGrp.Children.Add(move)
        MapTrGrp.Children.Add(scale)
        'Add translation and scaling to the associated plan map images
        'this proved a bitch to get to work for a while but google came to the rescue!
        MapTrGrpp.Children.Add(movep)
        MapTrGrpp.Children.Add(scalep)

        NothingToPlot("Section")

        'Build the Snap Circle which will be used during section line drawing to snap the cursor
        'circle doesn't get moved to the cursor, it is resized to the snap distance and output to screen pixel coordinates
        ' this circle is left at the screen root 0,0 coordinates of canvas
        SnapCir.Name = "SnapCir"
        ' SnapCir starts at 15 pixels until it is resized to the snap distance.
        SnapCir.Width = 15
        SnapCir.Height = 15
        SnapCir.Stroke = Brushes.Red
        SnapCir.StrokeThickness = 1
        SnapCir.Cursor = Cursors.Cross
        SnapCir.Visibility = Visibility.Hidden
        'add the ellipse
        Canvas1.Children.Add(SnapCir)

        'Build the new section line which is drawn while the user is drawing the section line
        'on the plan map by dragging the cursor. We add it hidden after the existing drawing lines
        '(not in front, to prevent hear straight down the line not right on it)
        'New line is created only when user is drawing a new section. So all details must be specified
        'before it is drawn
        'Add the new section line to the drawing
        NewChSec.Name = "ChSecLine"
        NewChSec.Stroke = Brushes.DarkRed
        NewChSec.Cursor = Cursors.Hand
        NewChSec.StrokeStartLineCap = PenLineCap.Triangle
        NewChSec.StrokeEndLineCap = PenLineCap.Triangle
        NewChSec.Visibility = Visibility.Collapsed
        ' This line is added after SnapCir, so it is drawn above the circle.
        Canvas1.Children.Add(NewChSec)

        cmbStationInc.SelectedIndex = 0
        ' Val reads only the leading number of the text. Text that does not start with a number
        ' gives 0.
        StaInc = Val(cmbStationInc.Text)

        ' Two equal values give dashes and gaps of the same length.
        LineDashArray.Add(2)
        LineDashArray.Add(2)

        ' At startup there is nothing to undo or redo.
        ButUndo.IsEnabled = False
        ButRedo.IsEnabled = False

        'Set 4 color reach gradient brush for reaches
        ReachBrush.StartPoint = New Point(0, 1)
        ReachBrush.EndPoint = New Point(0, 0)

        ' The dark stops at both edges and the light band from 0.4 to 0.6 give the reach a rounded
        ' look.
        DarkColorGS1.Color = Colors.Blue
        DarkColorGS1.Offset = 0
        ReachBrush.GradientStops.Add(DarkColorGS1)

        LightColorGS1.Color = Colors.LightBlue
        LightColorGS1.Offset = 0.4
        ReachBrush.GradientStops.Add(LightColorGS1)

        LightColorGS2.Color = Colors.LightBlue
        LightColorGS2.Offset = 0.6
        ReachBrush.GradientStops.Add(LightColorGS2)

        DarkColorGS2.Color = Colors.Blue
        DarkColorGS2.Offset = 1.0
        ReachBrush.GradientStops.Add(DarkColorGS2)

        ' Freezing makes the brush and its gradient stops read-only, so any later change to them
        ' raises an InvalidOperationException.
        ReachBrush.Freeze()

        'set concrete brush
        ColorConc1.Color = Colors.WhiteSmoke
        ColorConc1.Offset = 0
        ColorConc2.Color = Colors.WhiteSmoke
        ColorConc2.Offset = 0.2
        ColorConc3.Color = Colors.LightGray
        ColorConc3.Offset = 0.25
        ColorConc4.Color = Color.FromRgb(230, 230, 230)
        ColorConc4.Offset = 0.3
        ' Color is a structure, so this copies the value. Offsets 0.3 to 0.7 then form a flat
        ' light band across the deck.
        ColorConc5.Color = ColorConc4.Color
        ColorConc5.Offset = 0.7
        ColorConc6.Color = Colors.LightGray
        ColorConc6.Offset = 0.75
        ColorConc7.Color = Colors.WhiteSmoke
        ColorConc7.Offset = 0.8
        ColorConc8.Color = Colors.WhiteSmoke
        ColorConc8.Offset = 1

        BrDeckBrush.StartPoint = New Point(0, 1)
        BrDeckBrush.EndPoint = New Point(0, 0)
        BrDeckBrush.GradientStops.Add(ColorConc1)
        BrDeckBrush.GradientStops.Add(ColorConc2)
        BrDeckBrush.GradientStops.Add(ColorConc3)
        BrDeckBrush.GradientStops.Add(ColorConc4)
        BrDeckBrush.GradientStops.Add(ColorConc5)
        BrDeckBrush.GradientStops.Add(ColorConc6)
        BrDeckBrush.GradientStops.Add(ColorConc7)
        BrDeckBrush.GradientStops.Add(ColorConc8)
        BrDeckBrush.Freeze()

        'set pier brush
        DarkColorPier1.Color = Colors.LightGray
        DarkColorPier1.Offset = 0
        LightColorPier1.Color = Colors.WhiteSmoke
        LightColorPier1.Offset = 0.4
        LightColorPier2.Color = Colors.WhiteSmoke
        LightColorPier2.Offset = 0.6
        DarkColorPier2.Color = Colors.LightGray
        DarkColorPier2.Offset = 1
        PierBrush.StartPoint = New Point(0, 0)
        PierBrush.EndPoint = New Point(1, 0)
        ' Freezing PierBrush also freezes these four stops, so BridgeBrushPlan and CulvBrush below
        ' share them unchanged.
        PierBrush.GradientStops.Add(DarkColorPier1)
        PierBrush.GradientStops.Add(LightColorPier1)
        PierBrush.GradientStops.Add(LightColorPier2)
        PierBrush.GradientStops.Add(DarkColorPier2)
        PierBrush.Freeze()

        'Set abutment brush
        AbutColor1.Color = Color.FromRgb(230, 230, 230)
        AbutColor1.Offset = 0
        AbutColor2.Color = Colors.LightGray
        AbutColor2.Offset = 1
        AbutBrush.StartPoint = New Point(0, 1)
        AbutBrush.EndPoint = New Point(0, 0)
        AbutBrush.GradientStops.Add(AbutColor1)
        AbutBrush.GradientStops.Add(AbutColor2)

        'Set metal culvert brush
        CulvMetalBrush.StartPoint = New Point(0, 1)
        CulvMetalBrush.EndPoint = New Point(0, 0)
        MetalDarkColor1.Color = Colors.DarkSlateGray
        MetalLightColor1.Color = Colors.LightSlateGray
        MetalLightColor2.Color = Colors.LightSlateGray
        MetalDarkColor2.Color = Colors.DarkSlateGray
        MetalDarkColor1.Offset = 0
        MetalLightColor1.Offset = 0.4
        MetalLightColor2.Offset = 0.6
        MetalDarkColor2.Offset = 1
        CulvMetalBrush.GradientStops.Add(MetalDarkColor1)
        CulvMetalBrush.GradientStops.Add(MetalLightColor1)
        CulvMetalBrush.GradientStops.Add(MetalLightColor2)
        CulvMetalBrush.GradientStops.Add(MetalDarkColor2)
        CulvMetalBrush.Freeze()

        'Set embankment section gradient brush
        EmbankColor.Color = Color.FromRgb(160, 80, 20)
        PavementColor.Color = Color.FromRgb(79, 79, 79)
        YellowGreenColor.Color = Colors.YellowGreen
        YellowGreenColor.Offset = 0
        DarkGreenColor.Color = Color.FromRgb(0, 135, 0)
        DarkGreenColor.Offset = 1
        EmbankBrushSec.StartPoint = New Point(0, 0)
        EmbankBrushSec.EndPoint = New Point(0, 1)
        ' Offsets decide placement here too: with the points running top to bottom, this gives
        ' yellow green at the top and dark green at the bottom.
        EmbankBrushSec.GradientStops.Add(DarkGreenColor)
        EmbankBrushSec.GradientStops.Add(YellowGreenColor)
        EmbankBrushSec.Freeze()

        'Set embankment plan gradient brush
        YellowGreenColor1.Color = Colors.DarkGreen
        YellowGreenColor1.Offset = 0
        DarkGreenColor1.Color = Colors.YellowGreen
        DarkGreenColor1.Offset = 0.4
        YellowGreenColor2.Color = Colors.YellowGreen
        YellowGreenColor2.Offset = 0.6
        DarkGreenColor2.Color = Colors.DarkGreen
        DarkGreenColor2.Offset = 1
        EmbankBrushPlan.StartPoint = New Point(0, 0)
        EmbankBrushPlan.EndPoint = New Point(1, 0)
        ' Stop position comes from each Offset, not the order of adding. This gives dark green at
        ' both edges and yellow green from 0.4 to 0.6, whatever the stop names suggest.
        EmbankBrushPlan.GradientStops.Add(DarkGreenColor1)
        EmbankBrushPlan.GradientStops.Add(YellowGreenColor1)
        EmbankBrushPlan.GradientStops.Add(YellowGreenColor2)
        EmbankBrushPlan.GradientStops.Add(DarkGreenColor2)
        EmbankBrushPlan.Freeze()

        'Set channel bottom gradient brush
        ChDarkColor.Color = Color.FromRgb(218, 155, 32)
        ChDarkColor.Offset = 0
        ChLightColor.Color = Color.FromRgb(218, 185, 32)
        ChLightColor.Offset = 1
        ChannelBottomBrush.StartPoint = New Point(0, 0)
        ChannelBottomBrush.EndPoint = New Point(0, 1)
        ChannelBottomBrush.GradientStops.Add(ChDarkColor)
        ChannelBottomBrush.GradientStops.Add(ChLightColor)
        ChannelBottomBrush.Freeze()

        'set bridge brush for plan drawings
        BridgeBrushPlan.StartPoint = New Point(0, 0)
        BridgeBrushPlan.EndPoint = New Point(1, 0)
        BridgeBrushPlan.GradientStops.Add(DarkColorPier1)
        BridgeBrushPlan.GradientStops.Add(LightColorPier1)
        BridgeBrushPlan.GradientStops.Add(LightColorPier2)
        BridgeBrushPlan.GradientStops.Add(DarkColorPier2)
        BridgeBrushPlan.Freeze()

        'set culvert brush for plan drawings
        CulvBrush.StartPoint = New Point(0, 1)
        CulvBrush.EndPoint = New Point(0, 0)
        CulvBrush.GradientStops.Add(DarkColorPier1)
        CulvBrush.GradientStops.Add(LightColorPier1)
        CulvBrush.GradientStops.Add(LightColorPier2)
        CulvBrush.GradientStops.Add(DarkColorPier2)
        CulvBrush.Freeze()

        '==========================================================================================================================
        ' CLEAR FLEXGRIDS
        '==========================================================================================================================

        'Delete the existing column definitions
        'clear all grids
        ReachInputGrid.ItemsSource = Nothing
        ReachInputGrid.RowHeaders.Rows.Clear()
        ReachInputGrid.ColumnHeaders.Columns.Clear()
        ReachInputGrid.Rows.Clear()
        ReachInputGrid.Columns.Clear()
        ' This leaves one empty column for SetupReachInputGrid to build on.
        ReachInputGrid.Columns.Add(New Column)

        ' Making the cursor background match the grid background hides the current cell highlight.
        ReachInputGrid.CursorBackground = ReachInputGrid.Background
        SetupReachInputGrid()

        'Set Channel Section Input Grid
        ChInputGrid.ItemsSource = Nothing
        ChInputGrid.RowHeaders.Rows.Clear()
        ChInputGrid.ColumnHeaders.Columns.Clear()
        ChInputGrid.Rows.Clear()
        ChInputGrid.Columns.Clear()
        ChInputGrid.Columns.Add(New Column)

        ChInputGrid.CursorBackground = ChInputGrid.Background
        SetupSectionInputGrid()

        'set Flow Input Grid
        FlowInputGrid.ItemsSource = Nothing
        FlowInputGrid.RowHeaders.Rows.Clear()
        FlowInputGrid.ColumnHeaders.Columns.Clear()
        FlowInputGrid.Rows.Clear()
        FlowInputGrid.Columns.Clear()
        FlowInputGrid.Columns.Add(New Column)
        ' The flow grid starts with four columns and one extra column header row before its setup
        ' runs.
        FlowInputGrid.Columns.Add(New Column)
        FlowInputGrid.Columns.Add(New Column)
        FlowInputGrid.Columns.Add(New Column)
        FlowInputGrid.ColumnHeaders.Rows.Add(New Row)

        FlowInputGrid.CursorBackground = FlowInputGrid.Background
        SetupFlowInputGrid()

        QuickResultsGrid.ItemsSource = Nothing
        QuickResultsGrid.RowHeaders.Rows.Clear()
        QuickResultsGrid.ColumnHeaders.Columns.Clear()
        QuickResultsGrid.Rows.Clear()
        QuickResultsGrid.Columns.Clear()
        QuickResultsGrid.Columns.Add(New Column)
        QuickResultsGrid.Columns.Add(New Column)

        QuickResultsGrid.CursorBackground = QuickResultsGrid.Background
        SetupQuickResultsGrid()

        'Setup recent files list
        RecentProjList.Items.Item(4) = IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
        RecentProjList.Items.Item(3) = IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
        RecentProjList.Items.Item(2) = IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
        RecentProjList.Items.Item(1) = IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
        RecentProjList.Items.Item(0) = IO.Path.GetFileName(My.Settings.MrfFilePath0.ToString)

        'set surface flags and text boxes
        SurfaceON = False
        TINSurfaceOptions.Visibility = Visibility.Collapsed
        ZText.Visibility = Visibility.Collapsed
        TINSurfaceName.Visibility = Visibility.Collapsed
        TINSurfaceName.Text = ""
        SurfName = ""

        ' draw the standard x-y axis lines
        DrawXYAxis()

    End Sub

End Class
