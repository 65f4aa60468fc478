Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports Microsoft.Windows.Controls.Ribbon
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart

''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

#Region " Class level variables "

    ' License vars

    Private GridLableFlow, GridLableTime As Label

    ''' <summary>
    ''' A WPF element can have only one parent at a time. Adding this single Image, or the Label
    ''' fields, to a second panel's Children before removing it from the first throws an exception.
    ''' </summary>
    Private HydroImage As Image
    Private result As HitTestResult

    Private IconLabel As Label

    ' Used for selectors and drawing elements on main canvas
    Private RectOffsetX, RectOffsetY As Double

    ' Used for moving elements on main canvas
    Private OffsetX, OffsetY As Double
    Private HitImageName As String

    ''' <summary>
    ''' These start at 0, like every Integer field, and nothing in their declaration marks them as
    ''' unset. Code that reads them before assignment cannot tell 0 apart from a real value.
    ''' </summary>
    Private FromHyd As Integer
    Private ToHyd As Integer
    Private MIndex As Integer

    ' Icon image objects

    ' Copy/paste vars
    Private HnoTemp As Integer
    Private CopyHyd As Integer

    ' Accessing layers in canvas

#End Region

    ''' <summary>
    ''' The WithEvents fields let Handles clauses bind to whatever instance each field holds.
    ''' Assigning a new object to one of these fields detaches its handlers from the old instance
    ''' and attaches them to the new one.
    ''' </summary>
    Friend WithEvents PrimaryGrid As System.Windows.Controls.Grid
    Friend WithEvents DockPanel1 As System.Windows.Controls.DockPanel
    Friend WithEvents Ribbon As Microsoft.Windows.Controls.Ribbon.Ribbon
    Friend WithEvents MenuNew As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuOpen As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuSave As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuSaveAs As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuLicenseMgr As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuExit As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents RecentProjList As System.Windows.Controls.ListBox
    Friend WithEvents MenuRecentProjList As System.Windows.Controls.MenuItem
    Friend WithEvents Home As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents groupHome As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnSCS As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnRat As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnManual As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents groupHyd As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnAdd As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnReach As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnDivert As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnRoute As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents groupp As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnPond As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents groupy As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnRun As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents groupr As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnReport As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents groups As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnPrecip As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSettings As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents Help As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnHelp As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents Edit As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents groupCCP As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnCopy As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnPaste As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents groupID As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnInsert As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnDelete As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents BorderBot As System.Windows.Controls.Border
    Friend WithEvents sbar As System.Windows.Controls.Primitives.StatusBar
    Friend WithEvents StatusBarActiveStorm As System.Windows.Controls.TextBlock
    Friend WithEvents StatusBarIDFName As System.Windows.Controls.TextBlock
    Friend WithEvents StatusBarPrecipName As System.Windows.Controls.TextBlock
    Friend WithEvents StatusBarCustomName As System.Windows.Controls.TextBlock
    Friend WithEvents StatusBarBGImageName As System.Windows.Controls.TextBlock
    Friend WithEvents TIntText As System.Windows.Controls.TextBlock
    Friend WithEvents HydroNo As System.Windows.Controls.TextBlock
    Friend WithEvents XText As System.Windows.Controls.TextBlock
    Friend WithEvents YText As System.Windows.Controls.TextBlock
    Friend WithEvents TabControl1 As System.Windows.Controls.TabControl
    Friend WithEvents Model As System.Windows.Controls.TabItem
    Friend WithEvents Grid1 As System.Windows.Controls.Grid
    Friend WithEvents StackPanel1 As System.Windows.Controls.StackPanel
    Friend WithEvents ToolBar1 As System.Windows.Controls.ToolBar
    Friend WithEvents LableBut As System.Windows.Controls.Button
    Friend WithEvents ZoomReset As System.Windows.Controls.Button
    Friend WithEvents ButBGImage As System.Windows.Controls.Button
    Friend WithEvents MenuBackIn As System.Windows.Controls.MenuItem
    Friend WithEvents MenuBackClear As System.Windows.Controls.MenuItem
    Friend WithEvents PlanSlider As System.Windows.Controls.Slider
    Friend WithEvents ScrollViewer1 As System.Windows.Controls.ScrollViewer
    Friend WithEvents Canvas1 As System.Windows.Controls.Canvas
    Friend WithEvents SelRect1 As System.Windows.Shapes.Rectangle
    Friend WithEvents SelRect2 As System.Windows.Shapes.Rectangle
    Friend WithEvents SelRect3 As System.Windows.Shapes.Rectangle
    Friend WithEvents SelRect4 As System.Windows.Shapes.Rectangle
    Friend WithEvents SelRect5 As System.Windows.Shapes.Rectangle
    Friend WithEvents SelRect6 As System.Windows.Shapes.Rectangle
    Friend WithEvents SelRectDrag As System.Windows.Shapes.Rectangle
    Friend WithEvents Table As System.Windows.Controls.TabItem
    Friend WithEvents GridTableTab As System.Windows.Controls.Grid
    ''' <summary>
    ''' The Table tab and the Charts tab each declare their own set of eight return-period radio
    ''' buttons. The chart set repeats these names with a "Ch" suffix, so adding or removing a
    ''' period means changing both sets.
    ''' </summary>
    Friend WithEvents Year001 As System.Windows.Controls.RadioButton
    Friend WithEvents Year002 As System.Windows.Controls.RadioButton
    Friend WithEvents Year003 As System.Windows.Controls.RadioButton
    Friend WithEvents Year005 As System.Windows.Controls.RadioButton
    Friend WithEvents Year010 As System.Windows.Controls.RadioButton
    Friend WithEvents Year025 As System.Windows.Controls.RadioButton
    Friend WithEvents Year050 As System.Windows.Controls.RadioButton
    Friend WithEvents Year100 As System.Windows.Controls.RadioButton
    Friend WithEvents GridTable As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents ChartsTab As System.Windows.Controls.TabItem
    Friend WithEvents Year001Ch As System.Windows.Controls.RadioButton
    Friend WithEvents Year002Ch As System.Windows.Controls.RadioButton
    Friend WithEvents Year003Ch As System.Windows.Controls.RadioButton
    Friend WithEvents Year005Ch As System.Windows.Controls.RadioButton
    Friend WithEvents Year010Ch As System.Windows.Controls.RadioButton
    Friend WithEvents Year025Ch As System.Windows.Controls.RadioButton
    Friend WithEvents Year050Ch As System.Windows.Controls.RadioButton
    Friend WithEvents Year100Ch As System.Windows.Controls.RadioButton
    Friend WithEvents ChartList As System.Windows.Controls.ListBox
    Friend WithEvents ChartBorder As System.Windows.Controls.Border
    Friend WithEvents StackPanelCh As System.Windows.Controls.StackPanel
    Friend WithEvents ToolBarCh As System.Windows.Controls.ToolBar
    Friend WithEvents C1ChartButLeg As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents C1ChartButVol As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents C1ChartButElvt As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents C1ChartButExp As System.Windows.Controls.Button
    Friend WithEvents C1ChartNumericBut As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents HydroChart As C1.WPF.C1Chart.C1Chart
    Friend WithEvents HydroLegend As C1.WPF.C1Chart.C1ChartLegend
    Friend WithEvents HydChartTitle As System.Windows.Controls.TextBlock
    Friend WithEvents ChartGridBorder As System.Windows.Controls.Border
    Friend WithEvents ChartGrid As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents MenuExportHydGrid As System.Windows.Controls.MenuItem
    Friend WithEvents InputTab As System.Windows.Controls.TabControl
    Friend WithEvents TabNew As System.Windows.Controls.TabItem
    Friend WithEvents newhydno As System.Windows.Controls.Label
    Friend WithEvents TabProject As System.Windows.Controls.TabItem
    Friend WithEvents projname As System.Windows.Controls.TextBox
    Friend WithEvents engrname As System.Windows.Controls.TextBox
    Friend WithEvents coname As System.Windows.Controls.TextBox
    Friend WithEvents projnotes As System.Windows.Controls.TextBox
    Friend WithEvents ButOKProj As System.Windows.Controls.Button
    Friend WithEvents TabSCS As System.Windows.Controls.TabItem
    Friend WithEvents scshydno As System.Windows.Controls.Label
    Friend WithEvents scshydname As System.Windows.Controls.TextBox
    Friend WithEvents SCSArLab As System.Windows.Controls.Label
    Friend WithEvents ScsDrainageArea As System.Windows.Controls.TextBox
    Friend WithEvents ScsCurveNumber As System.Windows.Controls.TextBox
    Friend WithEvents SCSbutComp As System.Windows.Controls.Button
    Friend WithEvents scstcmethod As System.Windows.Controls.ComboBox
    Friend WithEvents ScsTc As System.Windows.Controls.TextBox
    Friend WithEvents scsbuttc As System.Windows.Controls.Button
    Friend WithEvents scsButOk As System.Windows.Controls.Button
    Friend WithEvents SCSBar As System.Windows.Controls.ProgressBar
    Friend WithEvents TabRat As System.Windows.Controls.TabItem
    Friend WithEvents rathydno As System.Windows.Controls.Label
    Friend WithEvents rathydname As System.Windows.Controls.TextBox
    Friend WithEvents RatArLab As System.Windows.Controls.Label
    Friend WithEvents ratda As System.Windows.Controls.TextBox
    Friend WithEvents RationalRunoffCoefficient As System.Windows.Controls.TextBox
    Friend WithEvents ratbutcomp As System.Windows.Controls.Button
    Friend WithEvents rattcmethod As System.Windows.Controls.ComboBox
    Friend WithEvents rattc As System.Windows.Controls.TextBox
    Friend WithEvents ratbuttc As System.Windows.Controls.Button
    Friend WithEvents ratcalcmethod As System.Windows.Controls.ComboBox
    Friend WithEvents ratasclimb As System.Windows.Controls.TextBox
    Friend WithEvents xTc1 As System.Windows.Controls.Label
    Friend WithEvents xTc2 As System.Windows.Controls.Label
    Friend WithEvents ratreclimb As System.Windows.Controls.TextBox
    Friend WithEvents ratButOk As System.Windows.Controls.Button
    Friend WithEvents RatBar As System.Windows.Controls.ProgressBar
    Friend WithEvents RatTableBorder As System.Windows.Controls.Border
    Friend WithEvents RatModTable As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents TabManual As System.Windows.Controls.TabItem
    Friend WithEvents manualhydno As System.Windows.Controls.Label
    Friend WithEvents manualhydname As System.Windows.Controls.TextBox
    Friend WithEvents manualRetPd As System.Windows.Controls.ComboBox
    Friend WithEvents manualTable As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents MenuManualPasteHyd As System.Windows.Controls.MenuItem
    Friend WithEvents manualButClear As System.Windows.Controls.Button
    Friend WithEvents manualButImport As System.Windows.Controls.Button
    Friend WithEvents manualButOk As System.Windows.Controls.Button
    Friend WithEvents ManBar As System.Windows.Controls.ProgressBar
    Friend WithEvents TabReach As System.Windows.Controls.TabItem
    Friend WithEvents reachhydno As System.Windows.Controls.Label
    Friend WithEvents reachhydname As System.Windows.Controls.TextBox
    Friend WithEvents InflowHyd As System.Windows.Controls.ComboBox
    Friend WithEvents ReachRouteMethod As System.Windows.Controls.ComboBox
    Friend WithEvents ReachSecType As System.Windows.Controls.ComboBox
    Friend WithEvents RLenLab As System.Windows.Controls.Label
    Friend WithEvents reachLn As System.Windows.Controls.TextBox
    Friend WithEvents reachSl As System.Windows.Controls.TextBox
    Friend WithEvents reachn As System.Windows.Controls.ComboBox
    Friend WithEvents bottomwidth As System.Windows.Controls.Label
    Friend WithEvents reachBWid As System.Windows.Controls.TextBox
    Friend WithEvents reachSSl As System.Windows.Controls.TextBox
    Friend WithEvents reachmaxd As System.Windows.Controls.Label
    Friend WithEvents reachMxD As System.Windows.Controls.TextBox
    Friend WithEvents reachcx As System.Windows.Controls.TextBox
    Friend WithEvents reachcm As System.Windows.Controls.TextBox
    Friend WithEvents reachButOk As System.Windows.Controls.Button
    Friend WithEvents ReachBar As System.Windows.Controls.ProgressBar
    Friend WithEvents TabJunct As System.Windows.Controls.TabItem
    Friend WithEvents juncthydno As System.Windows.Controls.Label
    Friend WithEvents Juncthydname As System.Windows.Controls.TextBox
    Friend WithEvents JunctList As System.Windows.Controls.ListBox
    Friend WithEvents junctButOk As System.Windows.Controls.Button
    Friend WithEvents JunctBar As System.Windows.Controls.ProgressBar
    Friend WithEvents TabRoute As System.Windows.Controls.TabItem
    Friend WithEvents routehydno As System.Windows.Controls.Label
    Friend WithEvents routehydname As System.Windows.Controls.TextBox
    Friend WithEvents RouteInflowHyd As System.Windows.Controls.ComboBox
    Friend WithEvents RoutePondName As System.Windows.Controls.ComboBox
    Friend WithEvents PondEditBut As System.Windows.Controls.Button
    Friend WithEvents PondLowCheck As System.Windows.Controls.CheckBox
    Friend WithEvents RouteLowPondName As System.Windows.Controls.ComboBox
    Friend WithEvents PondIntEditBut As System.Windows.Controls.Button
    Friend WithEvents WetPondLabel As System.Windows.Controls.Label
    Friend WithEvents RouteWetElev As System.Windows.Controls.ComboBox
    Friend WithEvents routeButOk As System.Windows.Controls.Button
    Friend WithEvents RouteBar As System.Windows.Controls.ProgressBar
    Friend WithEvents TabDivert As System.Windows.Controls.TabItem
    Friend WithEvents diverthydno As System.Windows.Controls.Label
    Friend WithEvents divert1hydname As System.Windows.Controls.TextBox
    Friend WithEvents divert2hydname As System.Windows.Controls.TextBox
    Friend WithEvents DivertInflowHyd As System.Windows.Controls.ComboBox
    Friend WithEvents divertOptFR As System.Windows.Controls.RadioButton
    Friend WithEvents divertOptCQ As System.Windows.Controls.RadioButton
    Friend WithEvents divertOptFF As System.Windows.Controls.RadioButton
    Friend WithEvents divertOptPS As System.Windows.Controls.RadioButton
    Friend WithEvents divertCQ As System.Windows.Controls.TextBox
    Friend WithEvents divertFR As System.Windows.Controls.TextBox
    Friend WithEvents divertFF As System.Windows.Controls.TextBox
    Friend WithEvents divertPS As System.Windows.Controls.ComboBox
    Friend WithEvents divertButOk As System.Windows.Controls.Button
    Friend WithEvents DivertBar As System.Windows.Controls.ProgressBar
    Friend WithEvents Expander1 As System.Windows.Controls.Expander
    Friend WithEvents GridQuickResults As C1.WPF.FlexGrid.C1FlexGrid

    Private _contentLoaded As Boolean

End Class
