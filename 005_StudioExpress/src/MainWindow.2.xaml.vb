Imports Microsoft.Windows.Controls
Imports Microsoft.Win32
Imports C1.WPF.FlexGrid
Imports System.Windows.Threading
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits Window

#Region "Members"
    Private TotalX, TotalY As Single
    ''' <summary>
    ''' This second set of Double limits starts at 0 independently of xMax, xMin, yMax and yMin.
    ''' Setting one set leaves the other unchanged.
    ''' </summary>
    Private xMax3, xMin3, yMax3, yMin3 As Double
    Private Clx, Cly As Single
    ''' <summary>
    ''' These flags start as False, so no panning, editing or surface-water state is active until
    ''' code sets one.
    ''' </summary>
    Private IsPanningSurface As Boolean
    Private IsEditingSurface As Boolean
    Private YZero As Single
    Private XZero As Single
    Private MaxXSurf As Single
    ''' <summary>
    ''' InLabel starts as Nothing. String.IsNullOrEmpty treats that the same as an empty label.
    ''' </summary>
    Private InLabel As String
    Private Dx As Double
    Private Dy As Double
    ''' <summary>
    ''' The Orig limits start at 0 and are separate fields from xMin, xMax, yMin and yMax. Assigning
    ''' to the working limits does not change them.
    ''' </summary>
    Private OrigxMin, OrigxMax, OrigyMin, OrigyMax As Double
    Private StartX, StartY As Double
    Private MaxX, MaxY, MinX, MinY As Double
    ''' <summary>
    ''' This field is Nothing until something is assigned to it, so reading VisualHit before then
    ''' throws.
    ''' </summary>
    Private result As System.Windows.Media.HitTestResult
    Friend WithEvents PrimaryGrid As Grid
    Friend WithEvents MenuNew As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuOpen As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuSave As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuSaveAs As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuLicenseMgr As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuExit As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents RecentProjList As ListBox
    Friend WithEvents MenuRecentProjList As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' Channels, Weirs, Orifices, Inlets, Hydrology and RibbonTabGW are ribbon tabs. ChannelsTab,
    ''' WeirsTab, OrificeTab, InletsTab, HydroTab and GroundwaterTab below are separate TabItem
    ''' controls, so selecting one kind does not by itself select the other.
    ''' </summary>
    Friend WithEvents Channels As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents btnReportCh As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSettingsCh As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnHelpCh As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents Weirs As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents btnReportWr As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSettingsWr As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents WeirHelpButton As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents Orifices As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents btnReportOr As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSettingsOr As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnHelpOr As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents Inlets As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents btnReportIn As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSettingsIn As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnHelpIn As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents Hydrology As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents btnPrecipHy As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnReportHy As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSettingsHy As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnHelpHy As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents RibbonTabGW As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents btnReportGw As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSettingsGw As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents GroundwaterHelpButton As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents ChannelsTab As System.Windows.Controls.TabItem
    Friend WithEvents ChlList As System.Windows.Controls.ListBox
    Friend WithEvents MenuCopyChList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuPasteChList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuClearChList As System.Windows.Controls.MenuItem
    Friend WithEvents ChDockPanel As DockPanel
    Friend WithEvents BtnChSection As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents BtnChRating As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents CheckEGLCh As CheckBox
    Friend WithEvents ChTabMain As TabControl
    Friend WithEvents ChTabPlot As TabItem
    Friend WithEvents ChPlotgd As Grid
    Friend WithEvents ChRedCircle As System.Windows.Shapes.Ellipse
    Friend WithEvents ChScroll As ScrollViewer
    ''' <summary>
    ''' ChStackPanel is a WrapPanel despite its name, and so is InStackPanel. Its children wrap to a
    ''' new row when the width runs out instead of stacking in one line.
    ''' </summary>
    Friend WithEvents ChStackPanel As WrapPanel
    Friend WithEvents ChRectBorder As Border
    Friend WithEvents ChImageRect As Image
    Friend WithEvents ChTrapBorder As Border
    Friend WithEvents ChImageTrap As Image
    Friend WithEvents ChTriangBorder As Border
    Friend WithEvents ChImageTriang As Image
    Friend WithEvents ChUserDefBorder As Border
    Friend WithEvents ChImageUserDef As Image
    Friend WithEvents ChParBorder As Border
    Friend WithEvents ChImagePar As Image
    Friend WithEvents ChCirPBorder As Border
    Friend WithEvents ChImageCirP As Image
    Friend WithEvents ChRectPBorder As Border
    Friend WithEvents ChImageRectP As Image
    Friend WithEvents ChEllipPBorder As Border
    Friend WithEvents ChImageElliptP As Image
    Friend WithEvents ChArchPBorder As Border
    Friend WithEvents ChImageArchP As Image
    Friend WithEvents MenuSaveChPlot As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' Each output and input grid is a C1FlexGrid declared WithEvents. Its grid events can
    ''' therefore be bound with Handles clauses on this field.
    ''' </summary>
    Friend WithEvents ChOutputGrid As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents MenuExportChGrid As System.Windows.Controls.MenuItem
    Friend WithEvents MenuCopyChGrid As System.Windows.Controls.MenuItem
    Friend WithEvents ChInputLabel As Label
    Friend WithEvents ChInputGrid As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents ChTvLabel As Label
    Friend WithEvents ButChOk As Button
    Friend WithEvents ButChClr As Button
    Friend WithEvents WeirsTab As TabItem
    Friend WithEvents MenuCopyWrList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuClearWrList As System.Windows.Controls.MenuItem
    Friend WithEvents BtnWeirRefresh As Button
    Friend WithEvents BtnWeirSection As Primitives.ToggleButton
    Friend WithEvents BtnWeirRating As Primitives.ToggleButton
    Friend WithEvents ButWrDatumDn As Button
    Friend WithEvents WrDataumLab As Label
    Friend WithEvents ButWrDatumUp As Button
    Friend WithEvents CheckEGLWr As CheckBox
    Friend WithEvents WrTabMain As TabControl
    Friend WithEvents WrTabPlot As TabItem
    Friend WithEvents WrPlotgd As Grid
    Friend WithEvents WrScroll As ScrollViewer
    Friend WithEvents WrWrapPanel As WrapPanel
    Friend WithEvents WrBorderRectSh As Border
    Friend WithEvents WrImageRectSh As Image
    Friend WithEvents WrBorderRectBr As Border
    Friend WithEvents WrImageRectBr As Image
    Friend WithEvents WrBorderTrap As Border
    Friend WithEvents WrImageTrap As Image
    Friend WithEvents WrBorderVn As Border
    Friend WithEvents WrImageVn As Image
    Friend WithEvents WrBorderCpnd As Border
    Friend WithEvents WrImageCpnd As Image
    Friend WithEvents MenuSaveWrPlot As System.Windows.Controls.MenuItem
    Friend WithEvents WrOutputGrid As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents MenuExportWrGrid As System.Windows.Controls.MenuItem
    Friend WithEvents MenuCopyWrGrid As System.Windows.Controls.MenuItem
    Friend WithEvents WrInputLabel As Label
    Friend WithEvents WrTvLabel As Label
    Friend WithEvents ButWrOk As Button
    Friend WithEvents ButWrClr As Button
    Friend WithEvents OrificeTab As TabItem
    Friend WithEvents MenuCopyOrList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuPasteOrList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuClearOrList As System.Windows.Controls.MenuItem
    Friend WithEvents OrDockPanel As DockPanel
    Friend WithEvents BtnOrRefresh As Button
    Friend WithEvents BtnOrSection As Primitives.ToggleButton
    Friend WithEvents BtnOrRating As Primitives.ToggleButton
    Friend WithEvents ButOrDatumDn As Button
    Friend WithEvents OrDataumLab As Label
    Friend WithEvents ButOrDatumUp As Button
    Friend WithEvents OrTabMain As System.Windows.Controls.TabControl
    Friend WithEvents OrTabPlot As System.Windows.Controls.TabItem
    Friend WithEvents OrPlotgd As System.Windows.Controls.Grid
    Friend WithEvents OrRedCircle As System.Windows.Shapes.Ellipse
    Friend WithEvents OrScroll As System.Windows.Controls.ScrollViewer
    Friend WithEvents OrWrapPanel As System.Windows.Controls.WrapPanel
    Friend WithEvents OrBorderCir As System.Windows.Controls.Border
    Friend WithEvents OrImageCir As System.Windows.Controls.Image
    Friend WithEvents OrBorderRect As System.Windows.Controls.Border
    Friend WithEvents OrImageRect As System.Windows.Controls.Image
    Friend WithEvents OrBorderPlate As System.Windows.Controls.Border
    Friend WithEvents OrImagePlate As System.Windows.Controls.Image
    Friend WithEvents MenuSaveOrPlot As System.Windows.Controls.MenuItem
    Friend WithEvents MenuExportOrGrid As System.Windows.Controls.MenuItem
    Friend WithEvents MenuCopyOrGrid As System.Windows.Controls.MenuItem
    Friend WithEvents OrInputLabel As System.Windows.Controls.Label
    Friend WithEvents ButOrOk As System.Windows.Controls.Button
    Friend WithEvents ButOrClr As System.Windows.Controls.Button
    Friend WithEvents InletsTab As System.Windows.Controls.TabItem
    Friend WithEvents MenuCopyInList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuPasteInList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuClearInList As System.Windows.Controls.MenuItem
    Friend WithEvents InDockPanel As DockPanel
    Friend WithEvents BtnInRefresh As Button
    Friend WithEvents BtnInSection As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents BtnInRating As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents InTabMain As TabControl
    Friend WithEvents InTabPlot As TabItem
    Friend WithEvents InPlotgd As Grid
    Friend WithEvents CanvasIn As Canvas
    Friend WithEvents MenuSaveInPlot As System.Windows.Controls.MenuItem
    Friend WithEvents InRedCircle As System.Windows.Shapes.Ellipse
    Friend WithEvents InScroll As ScrollViewer
    Friend WithEvents InStackPanel As WrapPanel
    Friend WithEvents InCurbBorder As Border
    Friend WithEvents InImageCurb As Image
    Friend WithEvents InGrateBorder As Border
    Friend WithEvents InImageGrate As Image
    Friend WithEvents InComboBorder As Border
    Friend WithEvents InImageCombo As Image
    Friend WithEvents InDropCurbBorder As Border
    Friend WithEvents InImageDropCurb As Image
    Friend WithEvents InDropGrateBorder As Border
    Friend WithEvents InImageDropGrate As Image
    Friend WithEvents InOutputGrid As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents MenuExportInGrid As System.Windows.Controls.MenuItem
    Friend WithEvents MenuCopyInGrid As System.Windows.Controls.MenuItem
    Friend WithEvents InInputLabel As Label
    Friend WithEvents ButInOk As Button
    Friend WithEvents ButInClr As Button
    Friend WithEvents HydroTab As TabItem
    Friend WithEvents HydList As ListBox
    Friend WithEvents MenuCopyHydList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuPasteHydList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuClearHydList As System.Windows.Controls.MenuItem
    Friend WithEvents HydDockPanel As DockPanel
    Friend WithEvents BtnHyRefresh As Button
    Friend WithEvents HydTabMain As TabControl
    Friend WithEvents HydTabPlot As TabItem
    Friend WithEvents HydPlotgd As Grid
    Friend WithEvents CanvasHy As Canvas
    Friend WithEvents MenuSaveHyPlot As System.Windows.Controls.MenuItem
    Friend WithEvents HyScroll As ScrollViewer
    Friend WithEvents HyWrapPanel As WrapPanel
    Friend WithEvents HyRatBorder As Border
    Friend WithEvents HyImageRat As Image
    Friend WithEvents HyModRatBorder As Border
    Friend WithEvents HyImageModRat As Image
    Friend WithEvents HyNRCSBorder As Border
    Friend WithEvents HyImageNRCS As Image
    ''' <summary>
    ''' EstStorChart and EstStorLegend are separate C1 chart objects held in separate fields.
    ''' Replacing one does not replace the other.
    ''' </summary>
    Friend WithEvents EstStorChart As C1.WPF.C1Chart.C1Chart
    Friend WithEvents MenuSaveEstStor As System.Windows.Controls.MenuItem
    Friend WithEvents EstStorLegend As C1.WPF.C1Chart.C1ChartLegend
    Friend WithEvents EstStorChartTitle As TextBlock
    Friend WithEvents HyOutputGrid As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents MenuExportHyGrid As System.Windows.Controls.MenuItem
    Friend WithEvents MenuCopyHyGrid As System.Windows.Controls.MenuItem
    Friend WithEvents HyInputLabel As Label
    Friend WithEvents HyInputGrid As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents HyLabel As Label
    Friend WithEvents ButHyOk As System.Windows.Controls.Button
    Friend WithEvents ButHyClr As System.Windows.Controls.Button
    Friend WithEvents GroundwaterTab As System.Windows.Controls.TabItem
    Friend WithEvents GwList As System.Windows.Controls.ListBox
    Friend WithEvents MenuCopyGwList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuPasteGwList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuClearGwList As System.Windows.Controls.MenuItem
    Friend WithEvents GwDockPanel As DockPanel
    Friend WithEvents BtnGwSection As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents BtnGwStageStor As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents BtnGwFxFy As System.Windows.Controls.Primitives.ToggleButton
    Friend WithEvents ButGwEqLW As System.Windows.Controls.Button
    Friend WithEvents GwTabMain As System.Windows.Controls.TabControl
    Friend WithEvents GwTabPlot As TabItem
    Friend WithEvents PlotGrid As Grid
    Friend WithEvents CanvasGw As Canvas
    Friend WithEvents GwScroll As ScrollViewer
    Friend WithEvents MenuSaveGwPlot As System.Windows.Controls.MenuItem
    Friend WithEvents GwOutputGrid As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents MenuExportGwGrid As System.Windows.Controls.MenuItem
    Friend WithEvents MenuCopyGwGrid As System.Windows.Controls.MenuItem
    Friend WithEvents GwInputLabel As Label
    Friend WithEvents GwInputGrid As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents ButGwOk As Button
    Friend WithEvents ButGwClr As Button
#End Region

End Class
