Imports System.IO
Imports System.Math
Imports System.Deployment.Application
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports C1.WPF.FlexGrid
Imports System.Xml.Serialization
Imports System.Security.Permissions


<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' ExitFromMenu and LetsCancel start as False until code sets them.
    ''' </summary>
    Private ExitFromMenu As Boolean

    'Variables for section plot drawing
    ''' <summary>
    ''' These bounds are separate Double fields from xMin, xMax, yMin and yMax, so changing the
    ''' working bounds leaves this set unchanged.
    ''' </summary>
    Private OrigxMin, OrigxMax, OrigyMin, OrigyMax As Double
    Private SetDx As Double

    'Variable for panning surveyed cross section background plot image
    Private TotMoveX As Single
    Private TotMoveY As Single

    'Variables for panning backdrop map image
    Private TotMoveXp As Single
    Private TotMoveYp As Single

    'Plan view and Longitudinal profile view graphcs plate variables
    Private XMLPlanFilename As String
    Private XMLPlanPath As String

    'Ground surface
    Private TINSurfaceWS As System.Windows.Media.Media3D.Point3D()
    ''' <summary>
    ''' Names declared together on one line with a single As clause all get that type, so these four
    ''' are Double.
    ''' </summary>
    Private xMaxS, xMinS, yMaxS, yMinS As Double
    Private BottomY As Integer
    Private TopY As Integer
    Private Scy As Single
    Private XTicks As Integer
    Private TotalX As Single
    Private TotalY As Single

    'Longitudinal profile plot variables
    ''' <summary>
    ''' Each of these eight edge arrays is Nothing until sized and is sized on its own. ReDim of one
    ''' leaves the others at their old length.
    ''' </summary>
    Private ChEdgeLX As Single()
    Private ChEdgeLY As Single()
    Private ChEdgeRX As Single()
    Private ChEdgeRY As Single()
    Private WSEdgeLX As Single()
    Private WSEdgeLY As Single()
    Private WSEdgeRX As Single()
    Private WSEdgeRY As Single()

    'Channel plan view plate DXF save variables
    Private DXFPlanFilename As String
    ''' <summary>
    ''' All four plan bounds share the Double type from the one As clause.
    ''' </summary>
    Private xMaxPr, xMinPr, yMaxPr, yMinPr As Double
    Private StartSecProf As Integer
    Private EndSecProf As Integer

    '3D plan view plate variables
    Private xMax3D, xMin3D As Double
    Private yMax3D, yMin3D As Double

    'Variables for 3D plan view plate control point area
    Private Xt As Single
    ''' <summary>
    ''' These are Single, which keeps about 7 significant digits. A value such as 1234567.8 is
    ''' stored as 1234568.
    ''' </summary>
    Private Yt As Single
    Private Zt As Single
    Private Xu As Single
    Private Yu As Single
    Private Zu As Single
    Private PFX As Single
    Private PFY As Single
    Private PFZ As Single
    Private TotDist3D As Single
    Private AbL3D As Single
    Private AbR3D As Single
    ''' <summary>
    ''' ABL3DElev and ABR3DElev are Nothing until sized, just like the edge arrays above.
    ''' </summary>
    Private ABL3DElev As Single()
    Private ABR3DElev As Single()
    Private StartSec3D As Integer
    Private EndSec3D As Integer
    ''' <summary>
    ''' Point is a structure, so the elements of a newly sized two-dimensional Point array all start
    ''' at (0, 0) rather than Nothing.
    ''' </summary>
    Private PlotAbutL3D As System.Windows.Point(,)
    Private PlotAbutR3D As System.Windows.Point(,)

    'Variables for adiustting plan view size
    Private MaxX As Single
    Private MaxY As Single
    Private MinX As Single
    Private MinY As Single

    'Variable for printing plan view
    Private OffsetX As Double
    Private OffsetY As Double
    Private StartX, StartY As Double
    Dim CopySecNo As Integer
    ''' <summary>
    ''' result stays Nothing until a hit test stores a value in it.
    ''' </summary>
    Private result As HitTestResult
    Private SnapToLine As Point
    Private SnapDnsRn As Integer
    Private SecSta As Single
    Private BeginSta As Single
    Private EndSta As Single
    Private RInc As Single

    'Grid view data input
    Private LastRow As Integer

#Region "Menu Things"


    ''' <summary>
    ''' RibbonWindow has the type of this class but is a separate field. It stays Nothing unless
    ''' something assigns it.
    ''' </summary>
    Friend WithEvents RibbonWindow As MainWindow
    Friend WithEvents MainGrid As Grid
    ''' <summary>
    ''' The Ribbon types used here come from the Microsoft.Windows.Controls.Ribbon namespace, not
    ''' System.Windows.Controls.Ribbon. Mixing the two sets of types in one ribbon will not compile.
    ''' </summary>
    Friend WithEvents Ribbon As Microsoft.Windows.Controls.Ribbon.Ribbon
    Friend WithEvents MenuNew As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuOpen As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuSave As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuSaveAs As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem

    Friend WithEvents MenuLicenseMgr As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuExit As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents RecentProjList As ListBox
    Friend WithEvents MenuRecentProjList As MenuItem
    Friend WithEvents HomeTab As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents btnSettings As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents groupr As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents MenuPrintAll As MenuItem
    Friend WithEvents MenuPrintSelSec As MenuItem
    Friend WithEvents ButUndo As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents ButRedo As Microsoft.Windows.Controls.Ribbon.RibbonButton

    'Font Changing variable declarations
    Friend WithEvents GroupFont As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents FontNamecmb As System.Windows.Controls.ComboBox
    Friend WithEvents FontSizecmb As System.Windows.Controls.ComboBox
    Friend WithEvents FontColorcmb As System.Windows.Controls.ComboBox

    Friend WithEvents PlanViewOptions As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents MenuReachNumbers As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents MenuSectionNumbers As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents MenuOverbanks As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents MenuUserDefinedLables As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents StaIncGroup As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents cmbStationInc As ComboBox
    Friend WithEvents ChannelWidth As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents TINSurfaceOptions As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents TINLight As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents TINDark As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents TINVisibility As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents btnHelp As Microsoft.Windows.Controls.Ribbon.RibbonButton
#End Region

    Friend WithEvents ComputeTab As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents RadProf1 As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents RadProf2 As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents RadProf3 As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton

    'scour equations
    Friend WithEvents RadACEq As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents RadAFSEq As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents RadGMEq As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton

    'supercrit flow depths problem
    Friend WithEvents CheckSuperCrit As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox

    'Ineffective Flow areas
    Friend WithEvents CheckIneff As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox

    Friend WithEvents CheckAutoOverbank As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents btnCompute As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents BorderBot As Border
    Friend WithEvents sbar As System.Windows.Controls.Primitives.StatusBar

    Friend WithEvents StatusBarBGImageName As TextBlock
    Friend WithEvents TINSurfaceName As TextBlock
    Friend WithEvents StatusBarSecNo As TextBlock
    Friend WithEvents StatusBarSecL As TextBlock
    Friend WithEvents StatusBarReachL As TextBlock
    Friend WithEvents XText As TextBlock   'Controls as mouse moves
    Friend WithEvents YText As TextBlock
    Friend WithEvents ZText As TextBlock

    Friend WithEvents InputGrid As Grid
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents Grid1 As Grid
    Friend WithEvents StackPanel1 As StackPanel

    'cross section editing module
    Friend WithEvents ToolBar1 As ToolBar
    Friend WithEvents ButOk As Button    ' temporary button to insert data
    Friend WithEvents ButAddReach As Button
    Friend WithEvents ButAddSection As Button
    Friend WithEvents ButAddBridge As Button

    Friend WithEvents MenuAddBridge As MenuItem 'Temporary menu to add a bridge
    Friend WithEvents MenuAddCulvert As MenuItem 'Temporary menu to add a culvert

    Friend WithEvents ButAddWeir As Button
    Friend WithEvents ButAddLabel As Button
    Friend WithEvents ButExtents As Button
    Friend WithEvents ButDelete As Button
    Friend WithEvents ButBackGrnd As Button 'button to set background images according to world file
    Friend WithEvents MenuBackIn As MenuItem 'button to set background images according to world file
    Friend WithEvents MenuAddControlPt As MenuItem
    Friend WithEvents MenuAddControlPt2 As MenuItem
    Friend WithEvents MenuConvertToBackgrnd As MenuItem
    Friend WithEvents MenuSetScreen As MenuItem
    Friend WithEvents MenuBackClear As MenuItem
    Friend WithEvents MenuBMPModelOut As MenuItem
    Friend WithEvents ButImport As Button
    Friend WithEvents MenuImportSurvey As MenuItem
    Friend WithEvents MenuImportReach As MenuItem
    Friend WithEvents MenuImportSec As MenuItem
    Friend WithEvents MenuImportRASGIS As MenuItem
    Friend WithEvents ButCurves As Button 'Button draw straight line or curve
    Friend WithEvents MenuReachCurves As MenuItem
    Friend WithEvents MenuReachStraight As MenuItem
    Friend WithEvents ButSurface As Button
    Friend WithEvents MenuImportXMLSurface As MenuItem
    Friend WithEvents MenuImportPtCloud As MenuItem
    Friend WithEvents ScrollViewer1 As ScrollViewer
    ''' <summary>
    ''' These four ellipses are WithEvents fields of type Ellipse. Any Handles clauses on them only
    ''' fire while they hold a created shape.
    ''' </summary>
    Friend WithEvents CntrlPtIn1 As System.Windows.Shapes.Ellipse
    Friend WithEvents CntrlPtOut1 As System.Windows.Shapes.Ellipse
    Friend WithEvents CntrlPtIn2 As System.Windows.Shapes.Ellipse
    Friend WithEvents CntrlPtOut2 As System.Windows.Shapes.Ellipse

    'Tab for entering cross-sectional info
    Friend WithEvents MenuSecList As ContextMenu
    Friend WithEvents MenuCopyPrevSecList As MenuItem
    Friend WithEvents MenuCopySecList As MenuItem
    Friend WithEvents MenuPasteSecList As MenuItem
    Friend WithEvents MenuClearSecList As MenuItem
    Friend WithEvents MenuInterpolateSec As MenuItem
    Friend WithEvents DockSection As DockPanel
    Friend WithEvents ElAdjust As TextBox
    Friend WithEvents ButElAdjust As Button
    Friend WithEvents BordSep3 As Border
    Friend WithEvents ButReverse As Button
    Friend WithEvents BordSep1 As Border
    Friend WithEvents ButLOBLeft As Button
    Friend WithEvents LabLOB As Label
    Friend WithEvents ButLOBRt As Button
    Friend WithEvents BordSep2 As Border
    Friend WithEvents ButROBLeft As Button
    Friend WithEvents LabROB As Label
    Friend WithEvents ButROBRt As Button
    Friend WithEvents BordSep4 As Border
    Friend WithEvents ButAddIneffL As Button
    Friend WithEvents MenuIneffLUb As MenuItem
    Friend WithEvents MenuIneffLB As MenuItem
    Friend WithEvents ButAddIneffR As Button
    Friend WithEvents MenuIneffRUb As MenuItem
    Friend WithEvents MenuIneffRB As MenuItem
    Friend WithEvents ButDelIneff As Button
    Friend WithEvents BordSep7 As Border
    Friend WithEvents ButSECDecrease As Button
    Friend WithEvents LabSEC As Label
    Friend WithEvents ButSECIncrease As Button
    Friend WithEvents CheckPersScale As CheckBox
    Friend WithEvents CheckShowTIN As CheckBox
    Friend WithEvents ChTabMain As TabControl
    Friend WithEvents ChTabPlot As TabItem
    Friend WithEvents ChPlotgd As Grid
    Friend WithEvents ScrollViewerSec As ScrollViewer
    Friend WithEvents MenuSaveChPlot As MenuItem
    Friend WithEvents DockProf As DockPanel
    Friend WithEvents ButProfDnDn As Button
    Friend WithEvents ProfSecDn As Label
    Friend WithEvents ButProfDnUp As Button
    Friend WithEvents BordProfSep1 As Border
    Friend WithEvents ButProfUpDn As Button
    Friend WithEvents ProfSecUp As Label
    Friend WithEvents ButProfUpUp As Button
    Friend WithEvents BordProfSep2 As Border
    Friend WithEvents CheckProfAll As CheckBox
    Friend WithEvents CheckProfYc As CheckBox
    Friend WithEvents CheckProfEGL As CheckBox
    Friend WithEvents CheckProfWS As CheckBox
    Friend WithEvents CheckProfOB As CheckBox
    Friend WithEvents CheckProfSec As CheckBox
    Friend WithEvents ScrollViewer4 As ScrollViewer
    Friend WithEvents MenuSaveProfPlot As MenuItem

    Friend WithEvents GridPlan As Grid
    Friend WithEvents StackPanel3 As StackPanel
    Friend WithEvents ToolBar3 As ToolBar  'Plan view ToolBar
    Friend WithEvents ButSectionsPl As Button 'Show or Hide Cross Sections on Plan View
    Friend WithEvents ButShowChnlPl As Button 'Show or Hide Channel edges on Plan View
    Friend WithEvents ButPlanCurved As Button
    Friend WithEvents ButPlanFlowPaths As Button 'Show or Hide Flow Paths on Plan View
    Friend WithEvents ButExtentsPl As Button   'button to zoom extents
    Friend WithEvents MenuDXFPlanOut As MenuItem 'Toolbar button to output DXF plan view file
    Friend WithEvents MenuBMPPlanOut As MenuItem
    Friend WithEvents ScrollViewer3 As ScrollViewer
    Friend WithEvents MenuSavePlanPlot As MenuItem

    Friend WithEvents Dock3D As DockPanel
    Friend WithEvents But3DDnDn As Button
    Friend WithEvents Label3DSecDn As Label
    Friend WithEvents But3DDnUp As Button
    Friend WithEvents Bord3DSep1 As Border
    Friend WithEvents But3DUpDn As Button
    Friend WithEvents Label3DSecUp As Label
    Friend WithEvents But3DUpUp As Button
    Friend WithEvents Bord3DSep2 As Border
    Friend WithEvents Check3DAll As CheckBox
    Friend WithEvents Bord3DSep As Border
    Friend WithEvents But3DXDn As Button
    Friend WithEvents Lab3DX As Label
    Friend WithEvents But3DXUp As Button
    Friend WithEvents BordSep5 As Border
    Friend WithEvents But3DYDn As Button
    Friend WithEvents Lab3DY As Label
    Friend WithEvents But3DYUp As Button
    Friend WithEvents BordSep6 As Border
    Friend WithEvents But3DRefresh As Button
    Friend WithEvents Check3DColor As CheckBox
    Friend WithEvents Check3DWS As CheckBox
    Friend WithEvents Check3DOB As CheckBox
    Friend WithEvents Check3DSec As CheckBox
    Friend WithEvents ScrollViewer3D As ScrollViewer
    Friend WithEvents MenuSave3DPlot As MenuItem

    'Summary results information
    Friend WithEvents ButResultsStd As Button
    Friend WithEvents ButResultsBr As Button
    Friend WithEvents ButResultsCulv As Button
    Friend WithEvents ButResultsWeir As Button
    Friend WithEvents ButResultsOrder As Button
    Friend WithEvents ButExportResults As Button
    Friend WithEvents NotesBox As RichTextBox


    'Variables for defining new geometry (channel geometry) data entry grid
    Friend WithEvents InputTab As TabControl
    Friend WithEvents TabReaches As TabItem
    Friend WithEvents TabSection As TabItem
    Friend WithEvents ChInputLabel As Label

    'Tab sections to enter flow data
    Friend WithEvents TabFlows As TabItem
    Friend WithEvents FlowInputGrid As C1FlexGrid
    Friend WithEvents ButFlowsClear As Button
    Friend WithEvents ButFlowsOk As Button
    Friend WithEvents TabQuickResults As TabItem
    Friend WithEvents QuickResultsLabel As Label
    Friend WithEvents QuickResultsGrid As C1FlexGrid
    Friend WithEvents MenuExportQResultsGrid As MenuItem 'Menu to export quick results grid
    Friend WithEvents NotesBoxQuickRes As RichTextBox


End Class
