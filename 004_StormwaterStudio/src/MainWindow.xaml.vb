Imports C1.WPF.FlexGrid
Imports System.IO
Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic
Imports System.Windows.Ink
Imports System.Media
Imports C1.WPF.C1Chart

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region " Variable Declarations"

    Private CanvasSizeRatio2 As Double
    Private CanvasSizeRatio3 As Double

    Private SnapDivNo As Integer

    Private LastRow As Integer

    Private OffsetX As Double
    Private OffsetY As Double
    Private SetDxLab As Double
    Private ImMovingInlId As Boolean
    Private ImMovingLineId As Boolean
    Private PendingLabelNo As Integer

    Private StartX As Double
    Private StartY As Double
    Private MStartX As Double
    Private MStartY As Double
    Private HitLineName As String
    Private SnapDnsLn As Integer

    Private SetDx As Double

    ''' <summary>
    ''' A running Double total drifts when built from many small steps: adding 0.1 ten times gives
    ''' 0.9999999999999999, not 1.
    ''' </summary>
    Private TotMoveX As Double
    Private TotMoveY As Double

    ''' <summary>
    ''' Both bound sets start at 0, so a width such as xMax - xMin is 0 until assigned. A Double
    ''' divided by it gives Infinity rather than an exception.
    ''' </summary>
    Private xMax As Double
    Private xMin As Double
    Private yMax As Double
    Private yMin As Double
    Private DragDeltaX As Double
    Private DragDeltaY As Double

    Private OrigxMin As Double
    Private OrigxMax As Double
    Private OrigyMin As Double
    Private OrigyMax As Double

    Private MaxX As Double
    Private MaxY As Double
    Private MinX As Double
    Private MinY As Double

    ''' <summary>
    ''' An array declared with empty parentheses is Nothing until ReDim, and indexing it before then
    ''' throws NullReferenceException.
    ''' </summary>
    Private DaOffset() As Single
    Private NLines As Integer

    Private xMax2 As Double
    Private xMin2 As Double
    Private yMax2 As Double
    Private yMin2 As Double

    ''' <summary>
    ''' XCord and YCord are separate arrays, each needing its own ReDim. Nothing in the declaration
    ''' keeps their lengths equal.
    ''' </summary>
    Private XCord() As Double
    Private YCord() As Double

    Private BeginY As Single
    ''' <summary>
    ''' BeginX is Integer while BeginY is Single. A fractional value converted into an Integer is
    ''' rounded with halves going to the even neighbour, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Private BeginX As Integer
    Private EndY As Single
    Private Scy As Single
    ''' <summary>
    ''' Scx and UserScx are Integer but their Y partners are Single, so only the X values lose
    ''' fractions on assignment.
    ''' </summary>
    Private Scx As Integer
    Private XTicks As Integer

    Private IsPanningProfile As Boolean
    Private IsEditingProfile As Boolean
    ''' <summary>
    ''' The X and Y offset arrays are sized independently, and each is Nothing until its own ReDim.
    ''' </summary>
    Private LeaderLabX() As Single                          'leader lab offset X from tail position
    Private LeaderLabY() As Single                          'leader lab offset Y from tail position
    Private LeaderLabEdited As Boolean                      'true after user has moved  the label
    Private LabelY() As Single                              'holds the label location

    Private ProfLineNo As Integer
    Private LineIndex As Integer
    Private ElevChange As Single
    ''' <summary>
    ''' Each backup array is sized on its own. ReDim Preserve keeps existing values, while a plain
    ''' ReDim resets every element to 0.
    ''' </summary>
    Private InvUBak() As Single
    ''' <summary>
    ''' Singles keep about 7 significant digits, so a value like 1234567.89 copied in comes back as
    ''' 1234567.875.
    ''' </summary>
    Private InvDBak() As Single
    Private LTypeBak() As Integer
    Private PRiseBak() As Single
    Private PSpanBak() As Single
    Private GeDBak() As Single
    Private GeBak() As Single
    Private NbBak() As Integer

    ''' <summary>
    ''' These strings are Nothing until assigned, and Path.Combine throws ArgumentNullException when
    ''' given Nothing.
    ''' </summary>
    Private DXFProfFilename As String
    Private DXFProfPath As String
    Private DXFPlanFilename As String
    Private DXFPlanPath As String


    Private PipeSpan As Single
    ''' <summary>
    ''' PipeLen is Integer while PipeSpan is Single, so a fractional length assigned here is rounded
    ''' half-to-even: 12.5 becomes 12.
    ''' </summary>
    Private PipeLen As Integer

    Private xMax3 As Double
    Private xMin3 As Double
    Private yMax3 As Double
    Private yMin3 As Double

    Private CenterlineX As Single
    Private CenterlineY As Single

    Private IsPanningSurface As Boolean
    Private IsEditingSurface As Boolean
    Private YZero As Single
    Private XZero As Single
    Private MaxXSurf As Single
    Private Scy3 As Single
    ''' <summary>
    ''' Zero until assigned. Integer \ or Mod by zero throws DivideByZeroException, unlike Double
    ''' division, which returns Infinity.
    ''' </summary>
    Private TickInterval As Integer

    Private RepFirst As Integer
    Private RepLast As Integer

    Private TempMH As System.Windows.Shapes.Ellipse
    ''' <summary>
    ''' VisualTreeHelper.HitTest returns Nothing when no visual lies under the point, so VisualHit
    ''' must not be read from this field without a check.
    ''' </summary>
    Private result As System.Windows.Media.HitTestResult
    Private SnapToLine As System.Windows.Point

    ''' <summary>
    ''' Nothing until assigned, like the DXF path strings above, so building a path from it needs a
    ''' check first.
    ''' </summary>
    Private StmFilename As String
    Private StmFilePath As String

#End Region

#Region "Control Declarations"

    ''' <summary>
    ''' Friend makes each control reachable from any code in the same assembly. WithEvents lets
    ''' Handles clauses attach to whichever instance the field holds.
    ''' </summary>
    Friend WithEvents PrimaryGrid As System.Windows.Controls.Grid
    ''' <summary>
    ''' These Ribbon types come from Microsoft.Windows.Controls.Ribbon, not from the
    ''' System.Windows.Controls.Ribbon classes built into .NET 4.5. The two sets are distinct
    ''' classes and do not convert into each other.
    ''' </summary>
    Friend WithEvents MainRibbon As Microsoft.Windows.Controls.Ribbon.Ribbon
    Friend WithEvents MenuNew As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuOpen As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuSave As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuSaveAs As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuLicenseMgr As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuExit As Microsoft.Windows.Controls.Ribbon.RibbonButton
    ''' <summary>
    ''' The recent-project list is a plain ListBox and MenuItem, not a Ribbon control, so it raises
    ''' the standard WPF events rather than Ribbon ones.
    ''' </summary>
    Friend WithEvents RecentProjList As System.Windows.Controls.ListBox
    Friend WithEvents MenuRecentProjList As System.Windows.Controls.MenuItem
    Friend WithEvents Home As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents groups As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnPrecip As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents groupr As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnReport As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents MenuPrintProf As System.Windows.Controls.MenuItem
    Friend WithEvents MenuPrintSelLines As System.Windows.Controls.MenuItem
    Friend WithEvents MenuPrintAllLines As System.Windows.Controls.MenuItem
    Friend WithEvents ButUndo As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents ButRedo As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents GroupFont As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents FontNamecmb As System.Windows.Controls.ComboBox
    Friend WithEvents FontSizecmb As System.Windows.Controls.ComboBox
    Friend WithEvents FontColorcmb As System.Windows.Controls.ComboBox
    Friend WithEvents PlanViewOptions As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents MenuLineNumbers As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents MenuLineIDs As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents MenuInletIDs As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents MenuGutterLines As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents MenuSurface As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents MenuShowDrainage As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents PlanViewLayout As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents LockJunctChk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents LockAnglesChk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents ChkBigCursor As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents PipeColor As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents RadConcrete As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents RadMetal As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents RadHDPE As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents TINSurfaceOptions As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents TINColorPcmb As System.Windows.Controls.ComboBox
    Friend WithEvents TINVisibility As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents TINSurfaceOptionsEx As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents TINColorExcmb As System.Windows.Controls.ComboBox
    Friend WithEvents TINVisibilityEx As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents Units As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents RadEnglish As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents RadMetric As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents butHelp As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents BtnResetPipeSettings As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents GroupSize As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    ''' <summary>
    ''' Each Ribbon combo box below is declared together with its RibbonGallery and
    ''' RibbonGalleryCategory. The items live in the category and the selection is tracked by the
    ''' gallery, so all three must be present.
    ''' </summary>
    Friend WithEvents MinPipeSizecmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents MinPipeSizeG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents MinPipeSizeGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents MaxPipeSizecmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents MaxPipeSizeG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents MaxPipeSizeGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents GroupVelocity As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents DesignVelcmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents DesignVelG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents DesignVelGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents DesignVelMaxcmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents DesignVelMaxG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents DesignVelMaxGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents MinSlopecmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents MinSlopeG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents MinSlopeGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents MaxSlopecmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents MaxSlopeG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents MaxSlopeGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents GroupCover As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents MinCovercmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents MinCoverG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents MinCoverGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents MinCoverZeroChk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents MatchCrownsRad As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents MatchInvRad As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents MLDropcmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents MLDropG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents MLDropGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents PipeDecreaseChk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents GroupOmit As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents Omit21Chk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents Omit27Chk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents Omit33Chk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents DefaultNvComboBox As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents DefaultNvGallery As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents DefaultNvGalleryCategory As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents DfBenchcmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents DfBenchG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents DfBenchGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents BtnResetInletSettings As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents BtnInletDefaults As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents ClogCurbcmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents ClogCurbG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents ClogCurbGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents ClogGratecmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents ClogGrateG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents ClogGrateGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents ClogCurbSagcmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents ClogCurbSagG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents ClogCurbSagGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents ClogGrateSagcmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents ClogGrateSagG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents ClogGrateSagGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents GDDepthcmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents GDDepthG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents GutterDepthGalleryCategory As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents InletNvComboBox As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents InletNvGallery As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents InletNvGalleryCategory As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents GroupInletReq As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents SpreadMaxcmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents SpreadMaxG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents SpreadMaxGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents groupy As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnRun As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents ReturnPeriodComboBox As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents ReturnPeriodGallery As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents ReturnPeriodGalleryCategory As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    Friend WithEvents MinTccmb As Microsoft.Windows.Controls.Ribbon.RibbonComboBox
    Friend WithEvents MinTcG As Microsoft.Windows.Controls.Ribbon.RibbonGallery
    Friend WithEvents MinTcGC As Microsoft.Windows.Controls.Ribbon.RibbonGalleryCategory
    ''' <summary>
    ''' CAP1Rad and CAP3Rad are plain WPF RadioButtons among Ribbon controls. Without a GroupName, a
    ''' RadioButton only excludes the other radio buttons sharing its parent.
    ''' </summary>
    Friend WithEvents CAP1Rad As System.Windows.Controls.RadioButton
    Friend WithEvents CAP2Chk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents CAP3Rad As System.Windows.Controls.RadioButton
    Friend WithEvents FollowGrndChk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents ChkInletControl As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents ChkSuperCrit As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    ''' <summary>
    ''' Mutual exclusion among these RibbonRadioButtons depends on their grouping, not on the order
    ''' they are declared in.
    ''' </summary>
    Friend WithEvents Hec22Radio As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents RadAASHTO As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents RadSuppressJL As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents ResetInvChk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents HoldOutfallInvChk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents ResetPipeSizeChk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents AccumKnownQsChk As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents UseInletCapCkh As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents SuppressPipeTimeCkh As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents NotifyVD As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents NotifyCap As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents NotifySlope As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents NotifySpread As Microsoft.Windows.Controls.Ribbon.RibbonCheckBox
    Friend WithEvents BorderBot As System.Windows.Controls.Border
    Friend WithEvents sbar As System.Windows.Controls.Primitives.StatusBar
    ''' <summary>
    ''' The project title is a TextBox, so unlike the TextBlock fields beside it, it accepts typing
    ''' unless it is made read-only.
    ''' </summary>
    Friend WithEvents StatusBarProjTitle As System.Windows.Controls.TextBox
    Friend WithEvents StatusBarIDFName As System.Windows.Controls.TextBlock
    Friend WithEvents StatusBarActiveStorm As System.Windows.Controls.TextBlock
    Friend WithEvents StatusBarNoLines As System.Windows.Controls.TextBlock
    Friend WithEvents TINSurfaceName As System.Windows.Controls.TextBlock
    Friend WithEvents TINSurfaceNameEx As System.Windows.Controls.TextBlock
    Friend WithEvents XText As System.Windows.Controls.TextBlock
    Friend WithEvents YText As System.Windows.Controls.TextBlock
    Friend WithEvents ZText As System.Windows.Controls.TextBlock
    Friend WithEvents ZTextEx As System.Windows.Controls.TextBlock
    Friend WithEvents CutFill As System.Windows.Controls.TextBlock
    Friend WithEvents StatusBarDx As System.Windows.Controls.TextBlock
    Friend WithEvents StatusBarDy As System.Windows.Controls.TextBlock
    Friend WithEvents DrArea As System.Windows.Controls.TextBlock
    Friend WithEvents InputGrid As System.Windows.Controls.Grid
    Friend WithEvents TabControl1 As System.Windows.Controls.TabControl
    Friend WithEvents PlanTab As System.Windows.Controls.TabItem
    Friend WithEvents Grid1 As System.Windows.Controls.Grid
    Friend WithEvents StackPanel1 As System.Windows.Controls.StackPanel
    Friend WithEvents ToolBar1 As System.Windows.Controls.ToolBar
    Friend WithEvents PickBut As System.Windows.Controls.Button
    Friend WithEvents ButtonAddLine As System.Windows.Controls.Button
    Friend WithEvents ButtonAddChnl As System.Windows.Controls.Button
    Friend WithEvents ButtonAddDa As System.Windows.Controls.Button
    Friend WithEvents ButAddLabel As System.Windows.Controls.Button
    Friend WithEvents ExtentsBut As System.Windows.Controls.Button
    Friend WithEvents ButCrossing As System.Windows.Controls.Button
    Friend WithEvents ButInsertJunct As System.Windows.Controls.Button
    Friend WithEvents ButRenum As System.Windows.Controls.Button
    Friend WithEvents ButDelete As System.Windows.Controls.Button
    Friend WithEvents ButDXF As System.Windows.Controls.Button
    Friend WithEvents MenuLandxmlIn As System.Windows.Controls.MenuItem
    Friend WithEvents MenuLandxmlOut As System.Windows.Controls.MenuItem
    Friend WithEvents MenuDXFLinesIn As System.Windows.Controls.MenuItem
    Friend WithEvents MenuDXFLinesOut As System.Windows.Controls.MenuItem
    Friend WithEvents ButBackGrnd As System.Windows.Controls.Button
    Friend WithEvents MenuBackIn As System.Windows.Controls.MenuItem
    Friend WithEvents MenuAddControlPt As System.Windows.Controls.MenuItem
    Friend WithEvents MenuAddControlPt2 As System.Windows.Controls.MenuItem
    Friend WithEvents MenuConvertToBackgrnd As System.Windows.Controls.MenuItem
    Friend WithEvents MenuSetScreen As System.Windows.Controls.MenuItem
    Friend WithEvents MenuBackClear As System.Windows.Controls.MenuItem
    Friend WithEvents MenuBMPModelOut As System.Windows.Controls.MenuItem
    Friend WithEvents ButSurface As System.Windows.Controls.Button
    Friend WithEvents MenuTINExist As System.Windows.Controls.MenuItem
    Friend WithEvents MenuTINProp As System.Windows.Controls.MenuItem
    Friend WithEvents ScrollViewer1 As System.Windows.Controls.ScrollViewer
    Friend WithEvents Canvas1 As System.Windows.Controls.Canvas
    Friend WithEvents SelRectDrag As System.Windows.Shapes.Rectangle
    Friend WithEvents CntrlPtIn1 As System.Windows.Shapes.Ellipse
    Friend WithEvents CntrlPtOut1 As System.Windows.Shapes.Ellipse
    Friend WithEvents CntrlPtIn2 As System.Windows.Shapes.Ellipse
    Friend WithEvents CntrlPtOut2 As System.Windows.Shapes.Ellipse
    Friend WithEvents SurfaceTab As System.Windows.Controls.TabItem
    Friend WithEvents BtnSurfRefresh As System.Windows.Controls.Button
    ''' <summary>
    ''' ToggleButton.IsChecked is Nullable(Of Boolean). Clicks alternate between True and False
    ''' while IsThreeState stays False, but code can still set it to Nothing.
    ''' </summary>
    Friend WithEvents BtnSurfSection As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents BtnSurfPlan As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents BtnSurfApron As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents ApronSeparator As System.Windows.Controls.Separator
    Friend WithEvents BtnSurfWater As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents BtnSurfaceOut As System.Windows.Controls.Button
    Friend WithEvents ButSurDn As System.Windows.Controls.Button
    Friend WithEvents LabelSurLineNo As System.Windows.Controls.Label
    Friend WithEvents ButSurUp As System.Windows.Controls.Button
    Friend WithEvents ScrollViewer3 As System.Windows.Controls.ScrollViewer
    Friend WithEvents Canvas3 As System.Windows.Controls.Canvas
    ''' <summary>
    ''' C1FlexGrid types come from C1.WPF.FlexGrid, imported at the top of this file, and are
    ''' distinct from the WPF DataGrid.
    ''' </summary>
    Friend WithEvents SurfaceDataGrid As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents ProfileTab As System.Windows.Controls.TabItem
    Friend WithEvents BtnProfRefresh As System.Windows.Controls.Button
    Friend WithEvents BtnReverseProf As System.Windows.Controls.Button
    Friend WithEvents ButProfYTicks As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents ButProfVScale As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents ButProfHScale As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents YTicksDn As System.Windows.Controls.Button
    Friend WithEvents YTicksUp As System.Windows.Controls.Button
    Friend WithEvents BtnProfIntLines As System.Windows.Controls.Button
    Friend WithEvents BtnProfVertLines As System.Windows.Controls.Button
    Friend WithEvents BtnProf3D As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents BtnProfFontUp As System.Windows.Controls.Button
    Friend WithEvents BtnProfFontDn As System.Windows.Controls.Button
    Friend WithEvents BtnProfJncLab As System.Windows.Controls.Button
    Friend WithEvents BtnProfLineLab As System.Windows.Controls.Button
    Friend WithEvents BtnProfGrnd As System.Windows.Controls.Button
    Friend WithEvents BtnProfHGL As System.Windows.Controls.Button
    Friend WithEvents BtnProfEGL As System.Windows.Controls.Button
    Friend WithEvents BtnProfOut As System.Windows.Controls.Button
    Friend WithEvents MenuProfImage As System.Windows.Controls.MenuItem
    Friend WithEvents MenuProfDXF As System.Windows.Controls.MenuItem
    Friend WithEvents SavedProfList As System.Windows.Controls.ComboBox
    Friend WithEvents BtnProfSave As System.Windows.Controls.Button
    Friend WithEvents BtnProfRemove As System.Windows.Controls.Button
    Friend WithEvents InteractiveToolBar As System.Windows.Controls.ToolBarTray
    Friend WithEvents ButIDn As System.Windows.Controls.Button
    Friend WithEvents LabelILineNo As System.Windows.Controls.Label
    Friend WithEvents ButIUp As System.Windows.Controls.Button
    ''' <summary>
    ''' These toggles share the Nullable IsChecked of the surface toggles above, so comparing with =
    ''' True treats Nothing as unchecked.
    ''' </summary>
    Friend WithEvents ButIInvDn As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents ButIInvUp As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents ButIRim As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents ButISize As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents ButIDecrease As System.Windows.Controls.Button
    Friend WithEvents ButIIncrease As System.Windows.Controls.Button
    Friend WithEvents ButIAlignDn As System.Windows.Controls.Button
    Friend WithEvents ButIAlighUp As System.Windows.Controls.Button
    Friend WithEvents ButIRedesign As System.Windows.Controls.Button
    Friend WithEvents MenuIRedesign1 As System.Windows.Controls.MenuItem
    Friend WithEvents MenuIRedesign2 As System.Windows.Controls.MenuItem
    Friend WithEvents ButICompute As System.Windows.Controls.Button
    Friend WithEvents CheckIAutoRun As System.Windows.Controls.CheckBox
    Friend WithEvents ButIRevert As System.Windows.Controls.Button
    Friend WithEvents ScrollViewer2 As System.Windows.Controls.ScrollViewer
    Friend WithEvents Canvas2 As System.Windows.Controls.Canvas
    Friend WithEvents ResultsTab As System.Windows.Controls.TabItem
    Friend WithEvents BtnResultsStd As System.Windows.Controls.Button
    Friend WithEvents BtnResultsHGL As System.Windows.Controls.Button
    Friend WithEvents SepAASHTO As System.Windows.Controls.Separator
    Friend WithEvents BtnResultsHGLAASHTO As System.Windows.Controls.Button
    Friend WithEvents BtnResultsInlets As System.Windows.Controls.Button
    Friend WithEvents BtnResultsCustom As System.Windows.Controls.Button
    Friend WithEvents BtnResultsCustom2 As System.Windows.Controls.Button
    Friend WithEvents CustomSeparator As System.Windows.Controls.Separator
    Friend WithEvents BtnResultsCustomEdit As System.Windows.Controls.Button
    Friend WithEvents BtnShareReport As System.Windows.Controls.Button
    Friend WithEvents MenuExportReport As System.Windows.Controls.MenuItem
    Friend WithEvents MenuImportReport As System.Windows.Controls.MenuItem
    Friend WithEvents BtnResultsOrder As System.Windows.Controls.Button
    Friend WithEvents BtnExportResults As System.Windows.Controls.Button
    Friend WithEvents ResultsGrid As C1.WPF.FlexGrid.C1FlexGrid
    ''' <summary>
    ''' A RichTextBox holds a FlowDocument, not a Text string, so its content is read and written
    ''' through a TextRange over the document.
    ''' </summary>
    Friend WithEvents NotesBox As System.Windows.Controls.RichTextBox
    Friend WithEvents InputTab As System.Windows.Controls.TabControl
    Friend WithEvents TabLine As System.Windows.Controls.TabItem
    Friend WithEvents TabLinesLb As System.Windows.Controls.Label
    Friend WithEvents ButReversePipes As System.Windows.Controls.Button

#End Region

End Class
