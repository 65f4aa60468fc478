#Region "Imports Statements"

Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Markup
Imports System.Reflection
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports System.IO                'for accessing files
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.Deployment.Application
Imports System.Runtime.InteropServices
Imports System.Windows.Interop
#End Region

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ' ------------------------------------------------------------------------------------------------
    ' Initialize new project
    ' ------------------------------------------------------------------------------------------------
    Private Sub MainWindow_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Startup for a new project: applies saved settings, sizes the sketch sheet, builds frozen
        ' brushes, rebuilds every input grid from empty and fills the recent-projects list.
        WindowState = WindowState.Normal
        GoMetric = My.Settings.SettingGoMetric          'English or Metric based on user settings
        If GoMetric = True Then                         'SI units
            RadMetric.IsChecked = True
            RadEnglish.IsChecked = False
        Else                                            'English units
            RadMetric.IsChecked = False
            RadEnglish.IsChecked = True
        End If

        ' Loaded runs after the first layout pass, so ActualHeight and ActualWidth hold the
        ' measured size of the scroll viewer here, and the sheet starts at the size of the visible
        ' area.
        Canvas1.Height = ScrollViewer1.ActualHeight         'get drawing sheet size based on screen resolution
        Canvas1.Width = ScrollViewer1.ActualWidth

        InitializeUnits()
        StartUp()

        Initialize()

        'context menu for right-click of drainage area label
        Me.dacmMenuItem.Header = "Convert drainage area boundary to icon..."
        Me.dacmMenuItem.Name = "DaDelete"
        Me.DrainAreaContextMenu.Items.Add(dacmMenuItem)

        LoadCustomReport(1)

        'CustomCols is the number of custom columns in the report.
        'Save it for later since it gets written over when a new report is used.
        CustomCols1 = CustomCols
        If CustomCols1 > 0 Then
            ' The button keeps its XAML caption when the first report has no custom columns. The
            ' name shown is the one at index CustomCols + 1.
            BtnResultsCustom.Content = "   " & CustomColName(1, CustomCols + 1, 0) & "   "
        End If

        LoadCustomReport(2)
        ' LoadCustomReport(2) has just replaced CustomCols, so CustomCols here and on the next
        ' lines is the count for the second report.
        CustomCols2 = CustomCols            'save for later
        If CustomCols2 > 0 Then
            BtnResultsCustom2.Content = "   " & CustomColName(2, CustomCols + 1, 0) & "   "
        End If

        'define tooltips not defined in XAML
        ReturnPeriodComboBox.ToolTipDescription = "Select the return period to be used." & vbCr & vbCr & _
                                            "Choose 'None' when using Known Qs only."

        CAP1Rad.ToolTip = "Computes overall system." & vbCr & vbCr & _
                          "Designs pipes sizes and sets inverts as needed."
        CAP2Chk.ToolTipDescription = "This option also balances Tc with the computed HGL."
        CAP3Rad.ToolTip = "Redesigns the entire system." & vbCr & vbCr & _
                               "All existing invert elevations and pipes sizes will be reset."
        FollowGrndChk.ToolTipDescription = "This option will force the pipe slopes to follow ground surface rather than " & _
                                           "the theoretical slope produced by Manning's equation."

        ButUndo.IsEnabled = False           'can't find any undos
        ButRedo.IsEnabled = False           'can't find any redos

        ButLinesNext.IsEnabled = False      'beginning no next line
        ButLinesPrev.IsEnabled = False      'and no previous line

        'Define Plan Sheet sizing variables
        CanvasSizeRatio = Canvas1.Width / Canvas1.Height

        xMin = DefxMin              'Xmin in inches
        xMax = DefxMax              'Xmax in inches

        yMin = DefyMin              'Ymin in inches
        ' For example, a 1200 by 800 canvas gives a ratio of 1.5, so an x span of 30 inches gives
        ' a y span of 20 inches. A zero canvas height with a nonzero width makes the ratio
        ' Infinity, which leaves yMax equal to yMin.
        yMax = yMin + (xMax - xMin) / CanvasSizeRatio     'adjust ymax for correct aspect ratio to plot sheet

        MapxMax = xMax
        MapxMin = xMin
        MapyMax = yMax
        MapyMin = yMin

        ' SetDx holds the starting horizontal span of the map, for example 30 inches for limits of
        ' 0 and 30.
        SetDx = MapxMax - MapxMin

        'set the sheet size and scaling factors
        MapTrGrp.Children.Add(move)                                         'move and
        ' Transforms in a group apply in the order they are added. The move runs first and the
        ' scale then also multiplies its offset, so swapping these two lines shifts where the
        ' sheet lands.
        MapTrGrp.Children.Add(scale)                                        'scale the sketch sheet

        ' The extents start equal to the sheet limits, so they begin as the whole visible sheet.
        MaxX = xMax
        MaxY = yMax
        MinX = xMin
        MinY = yMin

        'Pointer to snap drop on this inlet
        SnapCir.Name = "SnapCir"
        SnapCir.Width = IconWid
        SnapCir.Height = IconHt
        SnapCir.Stroke = Brushes.Red
        SnapCir.StrokeThickness = 1
        SnapCir.Visibility = Visibility.Hidden
        ' A WPF element can have only one parent, so adding SnapCir, DivCir or DivLb to a second
        ' panel without removing it first throws.
        Canvas1.Children.Add(SnapCir)

        'Pointer to flow split on this inlet
        DivCir.Name = "DivCir"
        ' The split marker is one and a half times the icon size, so a 20 by 20 icon gives a 30 by
        ' 30 circle.
        DivCir.Width = IconWid * 1.5
        DivCir.Height = IconHt * 1.5
        DivCir.Stroke = Brushes.Orange
        DivCir.StrokeThickness = 2
        DivCir.Visibility = Visibility.Hidden
        Canvas1.Children.Add(DivCir)

        'flow split label
        DivLb.FontFamily = New FontFamily("Arial")
        DivLb.FontSize = 12
        DivLb.Content = "Create Flow Split"
        DivLb.Visibility = Windows.Visibility.Hidden
        Canvas1.Children.Add(DivLb)

        'crossing line
        CrossLine.Name = "CrossLine"
        CrossLine.Stroke = Brushes.Red
        CrossLine.StrokeThickness = 4
        CrossLine.StrokeDashArray = CrossDashArray
        ' Unlike SnapCir and DivCir, CrossLine is not added to Canvas1 here.
        CrossLine.Visibility = Visibility.Hidden

        'Define Icon Design Sheet sizing variables
        CanvasSizeRatio2 = CanvasSizeRatio

        'Print Sheet Minimums and Maximums
        xMin2 = 100.0
        xMax2 = 400.0

        yMin2 = 10.0
        yMax2 = 50.0


        'BreakPt sheet sizing variables
        CanvasSizeRatio3 = CanvasSizeRatio

        'Print Sheet Minimums and Maximums
        xMin3 = 0.0              'Xmin in inches
        xMax3 = 25.0              'Xmax in inches

        yMin3 = 0.0              'Ymin in inches
        ' With the fixed 0 to 25 inch width, a ratio of 1.5 gives yMax3 = 25 / 1.5, about 16.67
        ' inches.
        yMax3 = yMin3 + (xMax3 - xMin3) / CanvasSizeRatio3      'adjust ymax for correct aspect ratio to plot sheet

        'Line Color
        LineDashArray.Add(4)            'dash followed by
        LineDashArray.Add(2)            '1/2 space for solid line
        ' Dash and gap lengths are multiples of the stroke thickness, so at CrossLine's thickness
        ' of 4 this gives a 16 unit dash and a 4 unit gap.
        CrossDashArray.Add(4)           'dash followed by
        CrossDashArray.Add(1)           'space for crossing marker

        'Define channel color with a gradient
        YellowGreenColor1.Color = Colors.YellowGreen
        YellowGreenColor1.Offset = 0.0

        DarkGreenColor1.Color = Colors.OliveDrab
        DarkGreenColor1.Offset = 0.35

        DarkGreenColor2.Color = Colors.OliveDrab
        DarkGreenColor2.Offset = 0.65

        YellowGreenColor2.Color = Colors.YellowGreen
        YellowGreenColor2.Offset = 1.0

        ' Offset 0 is the bottom edge and 1 the top. The OliveDrab band fills the middle 30
        ' percent, from 0.35 to 0.65, with YellowGreen at both edges.
        ChannelBrush.StartPoint = New Point(0, 1)
        ChannelBrush.EndPoint = New Point(0, 0)
        ChannelBrush.GradientStops.Add(YellowGreenColor1)
        ChannelBrush.GradientStops.Add(DarkGreenColor1)
        ChannelBrush.GradientStops.Add(YellowGreenColor2)
        ChannelBrush.GradientStops.Add(DarkGreenColor2)
        ' Freeze makes the brush and the GradientStop objects inside it read-only.
        ' YellowGreenColor1 and YellowGreenColor2 can still be added to ChannelBrushCurrent below,
        ' but any later change to their Color or Offset throws InvalidOperationException.
        ChannelBrush.Freeze()

        WaterColor1.Color = Colors.DodgerBlue
        WaterColor1.Offset = 0.45

        WaterColor2.Color = Colors.DodgerBlue
        WaterColor2.Offset = 0.55

        ' The stops are symmetric about 0.5, so running this brush top to bottom looks the same as
        ' bottom to top: a DodgerBlue band over the middle 10 percent.
        ChannelBrushCurrent.StartPoint = New Point(0, 0)
        ChannelBrushCurrent.EndPoint = New Point(0, 1)
        ChannelBrushCurrent.GradientStops.Add(YellowGreenColor1)
        ChannelBrushCurrent.GradientStops.Add(WaterColor1)
        ChannelBrushCurrent.GradientStops.Add(YellowGreenColor2)
        ChannelBrushCurrent.GradientStops.Add(WaterColor2)
        ChannelBrushCurrent.Freeze()

        WaterColor3.Color = Colors.DodgerBlue
        WaterColor3.Offset = 0.0
        WaterColor4.Color = Colors.LightBlue
        WaterColor4.Offset = 1.0

        DaWaterBrush.StartPoint = New Point(0, 0)
        DaWaterBrush.EndPoint = New Point(1, 0)
        DaWaterBrush.GradientStops.Add(WaterColor3)
        DaWaterBrush.GradientStops.Add(WaterColor4)
        DaWaterBrush.Freeze()

        'Define gray scale Concrete pipe
        ConcreteBrush.StartPoint = New Point(0, 1)
        ConcreteBrush.EndPoint = New Point(0, 0)

        DarkColorGS1.Color = System.Windows.Media.Color.FromRgb(150, 150, 150)
        DarkColorGS1.Offset = 0.0
        ConcreteBrush.GradientStops.Add(DarkColorGS1)

        LightColorGS1.Color = System.Windows.Media.Color.FromRgb(235, 235, 235)
        LightColorGS1.Offset = 0.45
        ConcreteBrush.GradientStops.Add(LightColorGS1)

        LightColorGS2.Color = LightColorGS1.Color
        LightColorGS2.Offset = 0.55
        ConcreteBrush.GradientStops.Add(LightColorGS2)

        DarkColorGS2.Color = DarkColorGS1.Color
        DarkColorGS2.Offset = 1.0
        ConcreteBrush.GradientStops.Add(DarkColorGS2)

        ' This Freeze also freezes DarkColorGS1, LightColorGS1, LightColorGS2 and DarkColorGS2.
        ' ProfMHBrush reuses them below, and they can be read but no longer changed.
        ConcreteBrush.Freeze()

        ' ------------------------------------------------------
        'Define gray scale Concrete arch top pipe
        ' ------------------------------------------------------
        ConcreteBrushArch.StartPoint = New Point(0, 1)
        ConcreteBrushArch.EndPoint = New Point(0, 0)

        DarkColorGS2Arch.Color = System.Windows.Media.Color.FromRgb(150, 150, 150)
        LightColorGS1Arch.Color = System.Windows.Media.Color.FromRgb(235, 235, 235)
        LightColorGS2Arch.Color = LightColorGS1Arch.Color
        DarkColorGS1Arch.Color = System.Windows.Media.Color.FromRgb(180, 180, 180)

        ' Offset 0 is the bottom edge here, so the light band sits between 10 and 30 percent of
        ' the height, low in the shape. The top edge is the darker gray of 150 and the bottom the
        ' gray of 180.
        DarkColorGS1Arch.Offset = 0.0
        LightColorGS1Arch.Offset = 0.1
        LightColorGS2Arch.Offset = 0.3
        DarkColorGS2Arch.Offset = 1.0

        ConcreteBrushArch.GradientStops.Add(DarkColorGS1Arch)
        ConcreteBrushArch.GradientStops.Add(LightColorGS1Arch)
        ConcreteBrushArch.GradientStops.Add(LightColorGS2Arch)
        ConcreteBrushArch.GradientStops.Add(DarkColorGS2Arch)

        ConcreteBrushArch.Freeze()

        ' ------------------------------------------------------
        'Define Metal gray scale pipe
        ' ------------------------------------------------------
        MetalBrushArch.StartPoint = New Point(0, 1)
        MetalBrushArch.EndPoint = New Point(0, 0)

        MetalDarkColor1Arch.Color = Colors.SlateGray
        MetalLightColor1Arch.Color = Colors.LightSteelBlue
        MetalLightColor2Arch.Color = Colors.LightSteelBlue
        MetalDarkColor2Arch.Color = Colors.SlateGray

        MetalDarkColor1Arch.Offset = 0.0
        MetalLightColor1Arch.Offset = 0.1
        MetalLightColor2Arch.Offset = 0.3
        MetalDarkColor2Arch.Offset = 1.0

        MetalBrushArch.GradientStops.Add(MetalDarkColor1Arch)
        MetalBrushArch.GradientStops.Add(MetalLightColor1Arch)
        MetalBrushArch.GradientStops.Add(MetalLightColor2Arch)
        MetalBrushArch.GradientStops.Add(MetalDarkColor2Arch)

        MetalBrushArch.Freeze()

        ' ------------------------------------------------------
        'Define HDPE gray scale pipe
        ' ------------------------------------------------------
        HDPEBrushArch.StartPoint = New Point(0, 1)
        HDPEBrushArch.EndPoint = New Point(0, 0)

        HDPEDarkColor1Arch.Color = System.Windows.Media.Color.FromRgb(64, 64, 64)
        HDPELightColor1Arch.Color = System.Windows.Media.Color.FromRgb(175, 175, 175)
        HDPELightColor2Arch.Color = HDPELightColor1Arch.Color
        HDPEDarkColor2Arch.Color = HDPEDarkColor1Arch.Color

        HDPEDarkColor1Arch.Offset = 0.0
        HDPELightColor1Arch.Offset = 0.1
        HDPELightColor2Arch.Offset = 0.3
        HDPEDarkColor2Arch.Offset = 1.0

        HDPEBrushArch.GradientStops.Add(HDPEDarkColor1Arch)
        HDPEBrushArch.GradientStops.Add(HDPELightColor1Arch)
        HDPEBrushArch.GradientStops.Add(HDPELightColor2Arch)
        HDPEBrushArch.GradientStops.Add(HDPEDarkColor2Arch)

        HDPEBrushArch.Freeze()

        ' ---------------------------------------------------------------------------------
        ' Define Metal gray-green scale pipe
        ' ---------------------------------------------------------------------------------
        MetalBrush.StartPoint = New Point(0, 1)
        MetalBrush.EndPoint = New Point(0, 0)

        MetalDarkColor1.Color = Colors.SlateGray
        MetalLightColor1.Color = Colors.LightSteelBlue
        MetalLightColor2.Color = Colors.LightSteelBlue
        MetalDarkColor2.Color = Colors.SlateGray

        MetalDarkColor1.Offset = 0.0
        MetalLightColor1.Offset = 0.4
        MetalLightColor2.Offset = 0.6
        MetalDarkColor2.Offset = 1.0

        MetalBrush.GradientStops.Add(MetalDarkColor1)
        MetalBrush.GradientStops.Add(MetalLightColor1)
        MetalBrush.GradientStops.Add(MetalLightColor2)
        MetalBrush.GradientStops.Add(MetalDarkColor2)

        MetalBrush.Freeze()

        ' ------------------------------------------------------
        'Define HDPE gray scale pipe
        ' ------------------------------------------------------
        HDPEBrush.StartPoint = New Point(0, 1)
        HDPEBrush.EndPoint = New Point(0, 0)

        HDPEDarkColor1.Color = System.Windows.Media.Color.FromRgb(64, 64, 64)
        HDPELightColor1.Color = System.Windows.Media.Color.FromRgb(160, 160, 160)
        HDPELightColor2.Color = HDPELightColor1.Color
        HDPEDarkColor2.Color = HDPEDarkColor1.Color

        HDPEDarkColor1.Offset = 0.0
        HDPELightColor1.Offset = 0.45
        HDPELightColor2.Offset = 0.55
        HDPEDarkColor2.Offset = 1.0

        HDPEBrush.GradientStops.Add(HDPEDarkColor1)
        HDPEBrush.GradientStops.Add(HDPELightColor1)
        HDPEBrush.GradientStops.Add(HDPELightColor2)
        HDPEBrush.GradientStops.Add(HDPEDarkColor2)

        HDPEBrush.Freeze()


        ' ------------------------------------------------------
        ' Define Caution Line color with a gradient
        ' ------------------------------------------------------

        CautionLineBrush.StartPoint = New Point(0, 1)
        CautionLineBrush.EndPoint = New Point(0, 0)

        CautionDarkColor1.Color = Colors.DarkGoldenrod
        CautionLightColor1.Color = Colors.Gold
        CautionLightColor2.Color = Colors.Gold
        CautionDarkColor2.Color = Colors.DarkGoldenrod

        CautionDarkColor1.Offset = 0.0
        CautionLightColor1.Offset = 0.5
        CautionLightColor2.Offset = 0.5
        CautionDarkColor2.Offset = 1.0

        CautionLineBrush.GradientStops.Add(CautionDarkColor1)
        CautionLineBrush.GradientStops.Add(CautionLightColor1)
        CautionLineBrush.GradientStops.Add(CautionLightColor2)
        CautionLineBrush.GradientStops.Add(CautionDarkColor2)

        CautionLineBrush.Freeze()

        ' ------------------------------------------------------
        ' Define Line Edit color with a gradient
        ' ------------------------------------------------------

        EditLineBrush.StartPoint = New Point(0, 1)
        EditLineBrush.EndPoint = New Point(0, 0)

        EditDarkColor1.Color = Colors.DarkRed
        EditLightColor1.Color = Colors.Tomato
        EditLightColor2.Color = Colors.Tomato
        EditDarkColor2.Color = Colors.DarkRed

        EditDarkColor1.Offset = 0.0
        EditLightColor1.Offset = 0.4
        EditLightColor2.Offset = 0.6
        EditDarkColor2.Offset = 1.0

        EditLineBrush.GradientStops.Add(EditDarkColor1)
        EditLineBrush.GradientStops.Add(EditLightColor1)
        EditLineBrush.GradientStops.Add(EditLightColor2)
        EditLineBrush.GradientStops.Add(EditDarkColor2)

        EditLineBrush.Freeze()

        ' ------------------------------------------------------
        'Define Manhole concrete color with a gradient
        ' ------------------------------------------------------
        ProfMHBrush.StartPoint = New Point(0, 0)
        ProfMHBrush.EndPoint = New Point(1, 0)

        ProfMHBrush.GradientStops.Add(DarkColorGS1)
        ProfMHBrush.GradientStops.Add(LightColorGS1)
        ProfMHBrush.GradientStops.Add(LightColorGS2)
        ProfMHBrush.GradientStops.Add(DarkColorGS2)

        ProfMHBrush.Freeze()

        ' ------------------------------------------------------
        'Define Plan Manhole Draw Context
        ' ------------------------------------------------------
        MHBrush.GradientOrigin = New Point(0.5, 0.5)        'this is the center point
        MHBrush.Center = New Point(0.5, 0.5)                'this is the focal point
        MHBrush.RadiusX = 0.5                               'semi major axis
        MHBrush.RadiusY = 0.5                               'semi minor axis
        MHBrush.GradientStops.Add(New GradientStop(Colors.WhiteSmoke, 0.7))
        MHBrush.GradientStops.Add(New GradientStop(Colors.LightGray, 1.0))
        MHBrush.Freeze()

        ' --------------------------------------------------------------------
        'Define Drop Inlet Ground surface rim Context
        ' --------------------------------------------------------------------
        DropCGrndBrush.GradientOrigin = New Point(0.5, 0.5)        'this is the center point
        DropCGrndBrush.Center = New Point(0.5, 0.5)                'this is the focal point
        DropCGrndBrush.RadiusX = 0.5                               'semi major axis
        DropCGrndBrush.RadiusY = 0.5                               'semi minor axis
        ' The fill is solid Green out to a quarter of the radius, then blends to GreenYellow at
        ' the rim.
        DropCGrndBrush.GradientStops.Add(New GradientStop(Colors.Green, 0.25))
        DropCGrndBrush.GradientStops.Add(New GradientStop(Colors.GreenYellow, 1.0))
        DropCGrndBrush.Freeze()

        ' ------------------------------------------------------
        'Define Embankment color with a gradient
        ' ------------------------------------------------------
        DarkColorEx1.Color = Colors.Goldenrod
        DarkColorEx1.Offset = 0.0
        LightColorEx1.Color = Colors.DarkGoldenrod
        LightColorEx1.Offset = 1.0

        EmbankBrush.StartPoint = New Point(0, 0)
        EmbankBrush.EndPoint = New Point(0, 1)
        EmbankBrush.GradientStops.Add(DarkColorEx1)
        EmbankBrush.GradientStops.Add(LightColorEx1)
        EmbankBrush.Freeze()

        ' ------------------------------------------------------
        'Define HGL line color with a gradient
        ' ------------------------------------------------------
        YellowGreenColor.Color = Colors.YellowGreen
        YellowGreenColor.Offset = 0.0
        DarkGreenColor.Color = Colors.DarkGreen
        DarkGreenColor.Offset = 1.0

        ChnlBrushProf.StartPoint = New Point(1, 0)
        ChnlBrushProf.EndPoint = New Point(1, 1)
        ChnlBrushProf.GradientStops.Add(YellowGreenColor)
        ChnlBrushProf.GradientStops.Add(DarkGreenColor)

        ChnlBrushProf.Freeze()

        GetPipeDesignSettings()         'populate pipe design settings dialog
        GetInletDesignSettings()        'populate inlet design settings dialog
        GetDefaultInletSettings()
        GetCalcOptionSettings()

        ' This runs after GoMetric is read from settings at the top, so the labels follow the
        ' saved unit choice.
        SetUnitsLabels()                'set the buttons to the default English or SI Units used in the project

        '********************************************************
        ' Clear anything in the LINES input data grid
        '********************************************************
        LinesInputGrid.ItemsSource = Nothing
        LinesInputGrid.RowHeaders.Rows.Clear()
        LinesInputGrid.ColumnHeaders.Columns.Clear()

        LinesInputGrid.Rows.Clear()
        LinesInputGrid.Columns.Clear()

        ' --------------------------------------------------------------
        'Create empty column to fix bug in data entry flexgrids
        ' --------------------------------------------------------------
        Me.LinesInputGrid.Columns.Add(New C1.WPF.FlexGrid.Column)

        'set up the Input LINES data grid
        SetupPipesInputGrid()
        ' --------------------------  end set-up Input Lines data grid -------------------------

        '********************************************************
        ' Clear anything in the Runoff input data grid
        '********************************************************
        RunoffInputGrid.ItemsSource = Nothing
        RunoffInputGrid.RowHeaders.Rows.Clear()
        RunoffInputGrid.ColumnHeaders.Columns.Clear()

        RunoffInputGrid.Rows.Clear()
        RunoffInputGrid.Columns.Clear()

        ' --------------------------------------------------------------
        'Create empty columns to fix bug in data entry flexgrids
        ' --------------------------------------------------------------
        Me.RunoffInputGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        Me.RunoffInputGrid.Columns.Add(New C1.WPF.FlexGrid.Column)

        'set up the Input Runoff data grid
        SetupRunoffInputGrid()
        ' --------------------------  end set-up runoff Input Data -------------------------

        '********************************************************
        ' Clear anything in the INLETS input data grid
        '********************************************************
        InletsInputGrid.ItemsSource = Nothing
        InletsInputGrid.RowHeaders.Rows.Clear()
        InletsInputGrid.ColumnHeaders.Columns.Clear()

        InletsInputGrid.Rows.Clear()
        InletsInputGrid.Columns.Clear()

        ' --------------------------------------------------------------
        'Create empty column to fix bug in data entry flexgrids
        ' --------------------------------------------------------------
        Me.InletsInputGrid.Columns.Add(New C1.WPF.FlexGrid.Column)

        'set up the INLETS Input data grid
        SetupInletsInputGrid()

        ' --------------------------  end set-up Input Lines data grid -------------------------
        LinesInputGrid.Visibility = Visibility.Hidden
        InletsInputGrid.Visibility = Visibility.Hidden
        RunoffInputGrid.Visibility = Visibility.Hidden

        '********************************************************
        ' Clear anything in the crossings input data grid
        '********************************************************
        CrossInputGrid.Visibility = Visibility.Hidden
        CrossInputGrid.ItemsSource = Nothing
        CrossInputGrid.RowHeaders.Rows.Clear()
        CrossInputGrid.ColumnHeaders.Columns.Clear()

        CrossInputGrid.Rows.Clear()
        CrossInputGrid.Columns.Clear()

        ' --------------------------------------------------------------
        'Create empty column to fix bug in data entry flexgrids
        ' --------------------------------------------------------------
        Me.CrossInputGrid.Columns.Add(New C1.WPF.FlexGrid.Column)

        'prepare the Crossing input data grid using template
        SetupCrossingInputGrid()

        ' --------------------------  end set-up Input data grid -------------------------

        '********************************************************
        ' Clear anything in the input surface data grid
        '********************************************************
        SurfaceDataGrid.ItemsSource = Nothing
        SurfaceDataGrid.RowHeaders.Rows.Clear()
        SurfaceDataGrid.ColumnHeaders.Columns.Clear()

        SurfaceDataGrid.Rows.Clear()
        SurfaceDataGrid.Columns.Clear()

        'prepare the Surface Data input data grid model
        SetupSurfaceDataGrid()

        ' --------------------------  end set-up Surface input data grid -------------------------

        '********************************************************
        ' Clear anything in the Results data grid
        '********************************************************
        ResultsInputGrid.ItemsSource = Nothing
        ResultsInputGrid.RowHeaders.Rows.Clear()
        ResultsInputGrid.ColumnHeaders.Columns.Clear()

        ResultsInputGrid.Rows.Clear()
        ResultsInputGrid.Columns.Clear()

        ' --------------------------------------------------------------
        'Create empty column to fix bug in data entry flexgrids
        ' --------------------------------------------------------------
        Me.ResultsInputGrid.Columns.Add(New C1.WPF.FlexGrid.Column)

        'set up the results input data grid
        SetupResultsInputGrid()

        'Actually populate the Results Data grid
        UpdateResultsInputGrid()

        ResultsInputGrid.Visibility = Visibility.Hidden

        'get menu options user selections
        MenuInletIDs.IsChecked = My.Settings.SettingShowInletIds             'display Inlet IDs on plan map ?
        MenuLineIDs.IsChecked = My.Settings.SettingShowLineIds              'display line IDs on plan map ?
        MenuLineNumbers.IsChecked = My.Settings.SettingShowLineNos           'display line numbers on plan map ?
        MenuGutterLines.IsChecked = My.Settings.SettingShowGutters           'display gutter lines on plan ?
        MenuShowDrainage.IsChecked = My.Settings.SettingShowUserLab           'display drainage area on the plan map ?
        ChkBigCursor.IsChecked = My.Settings.UseLargeCursor              'use large cursors for buttons ?

        'restore most recently used project pipe color
        Select Case My.Settings.SettingPipeColor
            Case 0              'Gray scale concrete pipe
                RadConcrete.IsChecked = True            'map concrete pipe icon
                LineBrush = ConcreteBrush               'set concrete pipe brush
                LineBrushArchProf = ConcreteBrushArch   'set the arch type drawing canvas brushes
                NewLineColor.Color = DarkColorGS1.Color 'Set Line color for drawing lines

            Case 1              'Metal pipe
                RadMetal.IsChecked = True               'map metal pipe icon
                LineBrush = MetalBrush                 'Green Scale Metal pipe
                LineBrushArchProf = MetalBrushArch      'set the arch drawing canvas brushes
                NewLineColor.Color = MetalDarkColor1.Color

            Case 2              'HDPE plastic pipe
                RadHDPE.IsChecked = True                'map HDPE pipe icon
                LineBrush = HDPEBrush                   'Gray Scale Plastic pipe
                LineBrushArchProf = HDPEBrushArch       'set the arch drawing canvas brushes
                NewLineColor.Color = HDPEDarkColor1.Color

            ' Any stored value other than 0, 1 or 2 falls back to concrete. Unlike Case 0, the
            ' drawing color here is taken from LineColor rather than DarkColorGS1.
            Case Else           'back to gray scale concrete pipes
                RadConcrete.IsChecked = True
                LineBrush = ConcreteBrush               'set concrete pipe brush
                LineBrushArchProf = ConcreteBrushArch   'set the arch drawing canvas brushes
                NewLineColor.Color = LineColor.Color     'Set Line color for drawing lines
        End Select

        'Recently used projects list
        RecentProjList.Items(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
        RecentProjList.Items(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
        RecentProjList.Items(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
        RecentProjList.Items(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
        RecentProjList.Items(0) = Path.GetFileName(My.Settings.MrfFilePath0.ToString)

        ' The sketching surface and the DTM surface each have their own flag, menu bar, Z box and
        ' name. Both are switched off and their names emptied, so no surface shows as loaded at
        ' startup.
        SurfaceON = False               'sketching surface not running
        TINSurfaceOptions.Visibility = Visibility.Collapsed 'hide the surface MenuBar
        ZText.Visibility = Visibility.Collapsed            'hide the Z display textbox
        TINSurfaceName.Visibility = Visibility.Collapsed    'hide the TINsurface name
        TINSurfaceName.Text = ""                        'no TINsurface yet
        SurfName = ""                                   'no TINsurface yet

        SurfaceONEx = False               'surface DTM building not running
        TINSurfaceOptionsEx.Visibility = Visibility.Collapsed 'hide the surface MenuBar
        ZTextEx.Visibility = Visibility.Collapsed            'hide the Z display textbox
        CutFill.Visibility = Visibility.Collapsed
        TINSurfaceNameEx.Visibility = Visibility.Collapsed    'hide the TINsurface name
        TINSurfaceNameEx.Text = ""                        'no TINsurface yet
        SurfNameEx = ""                                   'no TINsurface yet
        CutFill.Text = ""

        SetupProfilesList() 'set up Profile list selections

    End Sub
End Class
