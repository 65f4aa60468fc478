Imports Microsoft.Win32
Imports C1.WPF.FlexGrid
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.C1Chart
Imports C1.WPF
Imports System.Windows.Annotations
Imports System.Resources
Imports Microsoft.Windows.Controls.Ribbon

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class WindowIDF
    Inherits System.Windows.Window


    ''' <summary>
    ''' Single fields hold 0 until assigned and keep only about seven significant digits, so values
    ''' stored here are rounded to that precision.
    ''' </summary>
    Dim Depth2Yr60Min As Single
    Dim Depth100Yr60Min As Single

    ''' <summary>
    ''' Like the depths above, each coefficient reads as 0 if it is used before being assigned.
    ''' </summary>
    Dim Year2CoeffA As Single
    Dim Year2CoeffB As Single
    Dim Year100CoeffA As Single
    Dim Year100CoeffB As Single
    Dim Year2CoeffZ As Single
    Dim Year100CoeffZ As Single

    ''' <summary>
    ''' This field has the window's own type. Through WithEvents, any Handles clause naming
    ''' IDFCurves binds to whichever WindowIDF instance is assigned here, and to none while it is
    ''' Nothing.
    ''' </summary>
    Friend WithEvents IDFCurves As StudioExpress.WindowIDF
    Friend WithEvents MainGrid As System.Windows.Controls.Grid
    Friend WithEvents RibbonRain As Microsoft.Windows.Controls.Ribbon.Ribbon
    Friend WithEvents MenuExit As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents Home As Microsoft.Windows.Controls.Ribbon.RibbonTab
    Friend WithEvents groupIDFFile As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnOpen As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents btnSave As Microsoft.Windows.Controls.Ribbon.RibbonButton
    Friend WithEvents RainMap As Microsoft.Windows.Controls.Ribbon.RibbonGroup
    Friend WithEvents btnRainMaps As Microsoft.Windows.Controls.Ribbon.RibbonButton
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
    Friend WithEvents MainTab As System.Windows.Controls.TabControl
    Friend WithEvents IDFTab As System.Windows.Controls.TabItem
    Friend WithEvents IdfGrid As System.Windows.Controls.Grid
    Friend WithEvents ChartTitle As System.Windows.Controls.TextBox
    Friend WithEvents IDFChart As C1.WPF.C1Chart.C1Chart
    Friend WithEvents IDFLegend As C1.WPF.C1Chart.C1ChartLegend
    Friend WithEvents MenuSaveIDF As System.Windows.Controls.MenuItem
    Friend WithEvents TableBox As System.Windows.Controls.Border
    Friend WithEvents TableLabel As System.Windows.Controls.Label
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

End Class
