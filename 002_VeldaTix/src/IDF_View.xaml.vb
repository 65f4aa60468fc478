Imports C1.WPF.C1Chart
Imports C1.WPF.FlexGrid

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class WindowIDF
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    ' Properties and Variables ------------------------------------------------------------------------------------------------

    ' ComboBox Variables

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to this control's events. Replacing the field's value
    ''' moves those handlers to the new instance. Setting it to Nothing detaches them.
    ''' </summary>
    Friend WithEvents textbox As System.Windows.Controls.TextBox

    ' TreeView
    Private selectedTVI As System.Windows.Controls.TreeViewItem ' Represents the selected Items of the TreeView

    ' Storm Chart
    ''' <summary>
    ''' Starts as False, like FinishMe. Its meaning comes only from the code that sets and reads it.
    ''' </summary>
    Private WaitAMinute As Boolean


#Region "Precip Variables"

    ''' <summary>
    ''' Single keeps about seven significant digits, so sums and products of these fields round at
    ''' that precision. All of these fields start at 0 until assigned. Dividing a Single by 0 gives
    ''' Infinity or NaN instead of raising an error, so an unassigned value can reach later results
    ''' without any error.
    ''' </summary>
    Private Hour1Depth2Yr As Single
    Private Hour1Depth100Yr As Single

    ''' <summary>
    ''' Intercept and slope are kept as separate fields for the 2-year and 100-year cases. Code that
    ''' updates one of a pair and not the other leaves them out of step.
    ''' </summary>
    Private Intercept2Yr As Single
    Private Slope2Yr As Single

    Private Intercept100Yr As Single
    Private Slope100Yr As Single

    Private Offset2Yr As Single
    Private Elevation100Yr As Single

#End Region

    ''' <summary>
    ''' Because this field is WithEvents, Handles clauses can bind to events of another WindowIDF
    ''' instance held here. Until something assigns it, it is Nothing and none of those handlers
    ''' run.
    ''' </summary>
    Friend WithEvents IDFCurves As WindowIDF

    ' Controls
    Friend WithEvents MainGrid As System.Windows.Controls.Grid
    ''' <summary>
    ''' These types come from the Microsoft.Windows.Controls.Ribbon namespace of the Ribbon for WPF
    ''' library. They are not the System.Windows.Controls.Ribbon types of the framework, so an
    ''' instance of one cannot be assigned to a field of the other.
    ''' </summary>
    Friend WithEvents RibbonRain As Microsoft.Windows.Controls.Ribbon.Ribbon
    Friend WithEvents MenuExit As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents Home As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents groupIDFFile As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnOpen As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSave As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents groupHyd As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnNew As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents NOAA As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnNOAA As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents groupy As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnPrint As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnHelpIDF As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents Precipitation As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents groupPrecipFile As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnOpenPrecip As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSavePrecip As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnNOAAPrecip As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents groupPrint As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnPrecipPrint As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnHelpPrecip As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents Storm As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents groupStormFile As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnOpenStorm As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSaveStorm As Microsoft.Windows.Controls.Ribbon.RibbonButton
    ''' <summary>
    ''' btnCum and btnInc are radio buttons, so checking one unchecks the other only if both belong
    ''' to the same group.
    ''' </summary>
    Friend WithEvents btnCum As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents btnInc As Microsoft.Windows.Controls.Ribbon.RibbonRadioButton
    Friend WithEvents groupPrintStorm As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnStormPrint As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnHelpStorm As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents MainTab As System.Windows.Controls.TabControl
    Friend WithEvents IDFTab As System.Windows.Controls.TabItem
    Friend WithEvents IdfGrid As System.Windows.Controls.Grid
    Friend WithEvents ChartTitle As System.Windows.Controls.TextBox
    Friend WithEvents IDFChart As C1.WPF.C1Chart.C1Chart
    Friend WithEvents IDFLegend As C1.WPF.C1Chart.C1ChartLegend
    Friend WithEvents MenuSaveIDF As System.Windows.Controls.MenuItem
    Friend WithEvents TableBox As System.Windows.Controls.Border
    Friend WithEvents TableLabel As System.Windows.Controls.Label
    ''' <summary>
    ''' The FlexGrid fields hold C1FlexGrid controls from ComponentOne. Their rows, columns and cell
    ''' values follow that library's model, not the standard WPF DataGrid.
    ''' </summary>
    Friend WithEvents IDFTable As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents MenuExportIDFGrid As System.Windows.Controls.MenuItem
    Friend WithEvents SmallTableLabel As System.Windows.Controls.Label
    Friend WithEvents WizardIntro As System.Windows.Controls.TabItem
    Friend WithEvents RadioGrid As System.Windows.Controls.Grid
    Friend WithEvents OptionMapData As System.Windows.Controls.RadioButton
    Friend WithEvents OptionHydro35 As System.Windows.Controls.RadioButton
    Friend WithEvents OptionNOAA As System.Windows.Controls.RadioButton
    Friend WithEvents OptionExistingPts As System.Windows.Controls.RadioButton
    Friend WithEvents OptionCoeff As System.Windows.Controls.RadioButton
    Friend WithEvents OptionCoeffBDE As System.Windows.Controls.RadioButton
    Friend WithEvents OptionCoeffPoly As System.Windows.Controls.RadioButton
    Friend WithEvents Label1 As System.Windows.Controls.Label
    Friend WithEvents Label2 As System.Windows.Controls.Label
    Friend WithEvents Btn1Back As System.Windows.Controls.Button
    Friend WithEvents Btn1Next As System.Windows.Controls.Button
    Friend WithEvents Btn1Finish As System.Windows.Controls.Button
    Friend WithEvents Btn1WizCancel As System.Windows.Controls.Button
    Friend WithEvents Hydro35Tab As System.Windows.Controls.TabItem
    Friend WithEvents Hydro35Label1 As System.Windows.Controls.Label
    Friend WithEvents Hydro35Label2 As System.Windows.Controls.Label
    Friend WithEvents Hydro35Table As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents Hydro35Label3 As System.Windows.Controls.Label
    Friend WithEvents Btn2Back As System.Windows.Controls.Button
    Friend WithEvents Btn2Next As System.Windows.Controls.Button
    Friend WithEvents Btn2Finish As System.Windows.Controls.Button
    Friend WithEvents Btn2WizCancel As System.Windows.Controls.Button
    Friend WithEvents NOAATab As System.Windows.Controls.TabItem
    Friend WithEvents NOAATable As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents NOAALabel3 As System.Windows.Controls.Label
    Friend WithEvents Btn3Back As System.Windows.Controls.Button
    Friend WithEvents Btn3Next As System.Windows.Controls.Button
    Friend WithEvents Btn3Finish As System.Windows.Controls.Button
    Friend WithEvents Btn3WizCancel As System.Windows.Controls.Button
    Friend WithEvents ExistingPtsTab As System.Windows.Controls.TabItem
    Friend WithEvents ExistingBox As System.Windows.Controls.Border
    Friend WithEvents ExistingLabel As System.Windows.Controls.Label
    Friend WithEvents ExistingIDFTable As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents ExistingIDFLabel As System.Windows.Controls.Label
    Friend WithEvents Btn4Apply As System.Windows.Controls.Button
    Friend WithEvents Btn4Clear As System.Windows.Controls.Button
    Friend WithEvents Btn4Import As System.Windows.Controls.Button
    Friend WithEvents Btn4Back As System.Windows.Controls.Button
    Friend WithEvents Btn4Next As System.Windows.Controls.Button
    Friend WithEvents Btn4Finish As System.Windows.Controls.Button
    Friend WithEvents Btn4WizCancel As System.Windows.Controls.Button
    Friend WithEvents CoeffTab As System.Windows.Controls.TabItem
    Friend WithEvents CoeffBox As System.Windows.Controls.Border
    Friend WithEvents CoeffLabel As System.Windows.Controls.Label
    Friend WithEvents CoeffTable As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents BtnCoeffApply As System.Windows.Controls.Button
    Friend WithEvents BtnCoeffClear As System.Windows.Controls.Button
    Friend WithEvents BtnCoeffBack As System.Windows.Controls.Button
    Friend WithEvents BtnCoeffNext As System.Windows.Controls.Button
    Friend WithEvents BtnCoeffFinish As System.Windows.Controls.Button
    Friend WithEvents BtnCoeffCancel As System.Windows.Controls.Button
    Friend WithEvents PrecipTab As System.Windows.Controls.TabItem
    Friend WithEvents PrecipTable As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents PrecipLabel As System.Windows.Controls.Label
    Friend WithEvents btnPrecipImport As System.Windows.Controls.Button
    Friend WithEvents BtnPrecipClear As System.Windows.Controls.Button
    Friend WithEvents BtnPrecipApply As System.Windows.Controls.Button
    Friend WithEvents StormTab As System.Windows.Controls.TabItem
    ''' <summary>
    ''' The field is named TreeView, like its type. Inside this class, an unqualified TreeView
    ''' therefore refers to the field, and the type has to be written as
    ''' System.Windows.Controls.TreeView.
    ''' </summary>
    Friend WithEvents TreeView As System.Windows.Controls.TreeView
    Friend WithEvents MenuActivate As System.Windows.Controls.MenuItem
    Friend WithEvents SCSStorms As System.Windows.Controls.TreeViewItem
    Friend WithEvents TreeSCS As System.Windows.Controls.TextBlock
    Friend WithEvents Index01 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index02 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index03 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index04 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index05 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index06 As System.Windows.Controls.TreeViewItem
    Friend WithEvents IDFStorms As System.Windows.Controls.TreeViewItem
    Friend WithEvents TreeIDF As System.Windows.Controls.TextBlock
    Friend WithEvents Index07 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index08 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index09 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index10 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index11 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index12 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Huff1 As System.Windows.Controls.TreeViewItem
    Friend WithEvents TreeHuff1 As System.Windows.Controls.TextBlock
    Friend WithEvents Index13 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index14 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index15 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index16 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Huff2 As System.Windows.Controls.TreeViewItem
    Friend WithEvents TreeHuff2 As System.Windows.Controls.TextBlock
    Friend WithEvents Index17 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index18 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Huff3 As System.Windows.Controls.TreeViewItem
    Friend WithEvents TreeHuff3 As System.Windows.Controls.TextBlock
    Friend WithEvents Index19 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index20 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Custom As System.Windows.Controls.TreeViewItem
    Friend WithEvents TreeCustom As System.Windows.Controls.TextBlock
    Friend WithEvents Index21 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index22 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index23 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index24 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index25 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index26 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index27 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index28 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index29 As System.Windows.Controls.TreeViewItem
    Friend WithEvents Index30 As System.Windows.Controls.TreeViewItem
    Friend WithEvents StackPanelIndex As System.Windows.Controls.StackPanel
    Friend WithEvents Year000 As System.Windows.Controls.RadioButton
    Friend WithEvents Year001 As System.Windows.Controls.RadioButton
    Friend WithEvents Year002 As System.Windows.Controls.RadioButton
    Friend WithEvents Year003 As System.Windows.Controls.RadioButton
    Friend WithEvents Year005 As System.Windows.Controls.RadioButton
    Friend WithEvents Year010 As System.Windows.Controls.RadioButton
    Friend WithEvents Year025 As System.Windows.Controls.RadioButton
    Friend WithEvents Year050 As System.Windows.Controls.RadioButton
    Friend WithEvents Year100 As System.Windows.Controls.RadioButton
    Friend WithEvents YearAll As System.Windows.Controls.RadioButton
    Friend WithEvents StormTable As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents MenuExportStormGrid As System.Windows.Controls.MenuItem
    Friend WithEvents ChartBorder As System.Windows.Controls.Border
    Friend WithEvents StormChart As C1.WPF.C1Chart.C1Chart
    Friend WithEvents StormLegend As C1.WPF.C1Chart.C1ChartLegend
    Friend WithEvents MenuSaveStorm As System.Windows.Controls.MenuItem
    Friend WithEvents ChartTitleStorm As System.Windows.Controls.Label
    Friend WithEvents btnStormApply As System.Windows.Controls.Button
    Friend WithEvents btnStormClear As System.Windows.Controls.Button
    Friend WithEvents btnStormImport As System.Windows.Controls.Button

    ''' <summary>
    ''' This is the flag of the IComponentConnector pattern for loading XAML once. It starts as
    ''' False, so the first load is not skipped.
    ''' </summary>
    Private _contentLoaded As Boolean

End Class
