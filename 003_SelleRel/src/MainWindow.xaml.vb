Option Explicit On
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Media.TextFormatting
Imports System.Windows.Media.Animation
Imports System.Math
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Dim LastRow As Integer
    Dim TotalX, TotalY As Single
    ''' <summary>
    ''' All five are Single because the single As clause covers every name.
    ''' </summary>
    Dim CenterXx As Single
    Dim CenterYy As Single
    ''' <summary>
    ''' This stays Nothing until a hit test result is assigned, so read it only after a hit test has
    ''' run.
    ''' </summary>
    Dim result As HitTestResult
    Dim StartX, StartY As Double
    ''' <summary>
    ''' These are Single while xMax, xMin, yMax and yMin are Double. Copying a Double here rounds
    ''' it: 12345678.9 is stored as 12345679.
    ''' </summary>
    Dim MaxX, MaxY, MinX, MinY As Single
    Dim DeltaX, DeltaY As Double
    ''' <summary>
    ''' These have the same Double type as xMax, xMin, yMax and yMin, so copying values between the
    ''' two sets loses no precision.
    ''' </summary>
    Dim OrigxMin, OrigxMax, OrigyMin, OrigyMax As Double
    Dim ScourPlanView As Boolean
    Dim ScourApronWUp, ScourApronWd As Single
    Friend WithEvents MenuLicenseMgr As Microsoft.Windows.Controls.Ribbon.RibbonApplicationMenuItem
    Friend WithEvents MenuExit As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents RecentProjList As System.Windows.Controls.ListBox
    Friend WithEvents MenuRecentProjList As System.Windows.Controls.MenuItem
    Friend WithEvents Culv As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents btnPrecipCulv As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnReportCulv As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSettingsCulv As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnHelp As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents Channels As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents btnPrecipCh As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnReportCh As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSettingsCh As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnHelpCh As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents MainTab As System.Windows.Controls.TabControl
    Friend WithEvents CulvTab As System.Windows.Controls.TabItem
    Friend WithEvents GridSplitterCu As System.Windows.Controls.GridSplitter
    Friend WithEvents CulvertList As System.Windows.Controls.ListBox
    Friend WithEvents MenuCopyCulvList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuPasteCulvList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuClearCulvList As System.Windows.Controls.MenuItem
    Friend WithEvents RadButCulvProfile As System.Windows.Controls.RadioButton
    Friend WithEvents RadButCulvSect As System.Windows.Controls.RadioButton
    Friend WithEvents RadButCulvPlan As System.Windows.Controls.RadioButton
    Friend WithEvents RadButCulvRating As System.Windows.Controls.RadioButton
    Friend WithEvents RadButCulvScour As System.Windows.Controls.RadioButton
    Friend WithEvents RadButCulvApron As System.Windows.Controls.RadioButton
    Friend WithEvents CheckChCulv As System.Windows.Controls.CheckBox
    Friend WithEvents CheckCDLCulv As System.Windows.Controls.CheckBox
    Friend WithEvents CheckEGLCulv As System.Windows.Controls.CheckBox
    Friend WithEvents CheckHGLCulv As System.Windows.Controls.CheckBox
    Friend WithEvents CulvTabMain As System.Windows.Controls.TabControl
    Friend WithEvents CulvTabPlot As System.Windows.Controls.TabItem
    Friend WithEvents CulvPlotgd As System.Windows.Controls.Grid
    Friend WithEvents CuRedCircle As System.Windows.Shapes.Ellipse
    Friend WithEvents MenuSaveCulvPlot As System.Windows.Controls.MenuItem
    Friend WithEvents StatusBar As System.Windows.Controls.Primitives.StatusBar
    Friend WithEvents XText As System.Windows.Controls.TextBlock
    Friend WithEvents YText As System.Windows.Controls.TextBlock
    Friend WithEvents CulvOutputGrid As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents MenuExportCulvGrid As System.Windows.Controls.MenuItem
    Friend WithEvents MenuCopyCulvGrid As System.Windows.Controls.MenuItem
    Friend WithEvents CulvInputLabel As System.Windows.Controls.Label
    Friend WithEvents ProgressBarCulv As System.Windows.Controls.ProgressBar
    Friend WithEvents ButCulvOk As System.Windows.Controls.Button
    Friend WithEvents ButCulvClr As System.Windows.Controls.Button
    Friend WithEvents ChannelsTab As System.Windows.Controls.TabItem
    Friend WithEvents ChlList As System.Windows.Controls.ListBox
    Friend WithEvents MenuCopyChList As System.Windows.Controls.MenuItem
    Friend WithEvents MenuClearChList As System.Windows.Controls.MenuItem
    Friend WithEvents RadButChSect As System.Windows.Controls.RadioButton
    Friend WithEvents RadButChRating As System.Windows.Controls.RadioButton
    Friend WithEvents CheckEGLCh As System.Windows.Controls.CheckBox
    Friend WithEvents ChTabMain As System.Windows.Controls.TabControl
    Friend WithEvents ChTabPlot As System.Windows.Controls.TabItem
    Friend WithEvents ChPlotgd As System.Windows.Controls.Grid
    Friend WithEvents MenuSaveChPlot As System.Windows.Controls.MenuItem
    Friend WithEvents MenuExportChGrid As System.Windows.Controls.MenuItem
    Friend WithEvents MenuCopyChGrid As System.Windows.Controls.MenuItem
    Friend WithEvents ChInputLabel As System.Windows.Controls.Label
    Friend WithEvents ChInputGrid As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents ButChOk As System.Windows.Controls.Button
    Friend WithEvents ButChClr As System.Windows.Controls.Button
End Class
