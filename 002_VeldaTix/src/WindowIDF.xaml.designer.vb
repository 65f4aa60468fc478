Partial Public Class WindowIDF
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.IDFCurves = CType(target,WindowIDF)
            Return
        End If
        If (connectionId = 2) Then
            Me.MainGrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 3) Then
            Me.RibbonRain = CType(target,Microsoft.Windows.Controls.Ribbon.Ribbon)
            Return
        End If
        If (connectionId = 4) Then
            Me.MenuExit = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 5) Then
            Me.Home = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonTab)
            Return
        End If
        If (connectionId = 6) Then
            Me.groupIDFFile = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 7) Then
            Me.btnOpen = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 8) Then
            Me.btnSave = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 9) Then
            Me.groupHyd = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 10) Then
            Me.btnNew = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 11) Then
            Me.NOAA = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 12) Then
            Me.btnNOAA = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 13) Then
            Me.groupy = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 14) Then
            Me.btnPrint = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 15) Then
            Me.btnHelpIDF = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 16) Then
            Me.Precipitation = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonTab)
            Return
        End If
        If (connectionId = 17) Then
            Me.groupPrecipFile = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 18) Then
            Me.btnOpenPrecip = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 19) Then
            Me.btnSavePrecip = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 20) Then
            Me.btnNOAAPrecip = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 21) Then
            Me.groupPrint = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 22) Then
            Me.btnPrecipPrint = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 23) Then
            Me.btnHelpPrecip = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 24) Then
            Me.Storm = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonTab)
            Return
        End If
        If (connectionId = 25) Then
            Me.groupStormFile = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 26) Then
            Me.btnOpenStorm = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 27) Then
            Me.btnSaveStorm = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 28) Then
            Me.btnCum = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonRadioButton)
            Return
        End If
        If (connectionId = 29) Then
            Me.btnInc = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonRadioButton)
            Return
        End If
        If (connectionId = 30) Then
            Me.groupPrintStorm = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 31) Then
            Me.btnStormPrint = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 32) Then
            Me.btnHelpStorm = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 33) Then
            Me.MainTab = CType(target,System.Windows.Controls.TabControl)
            Return
        End If
        If (connectionId = 34) Then
            Me.IDFTab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 35) Then
            Me.IdfGrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 36) Then
            Me.ChartTitle = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 37) Then
            Me.IDFChart = CType(target,C1.WPF.C1Chart.C1Chart)
            Return
        End If
        If (connectionId = 38) Then
            Me.IDFLegend = CType(target,C1.WPF.C1Chart.C1ChartLegend)
            Return
        End If
        If (connectionId = 39) Then
            Me.MenuSaveIDF = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 40) Then
            Me.TableBox = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 41) Then
            Me.TableLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 42) Then
            Me.IDFTable = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 43) Then
            Me.MenuExportIDFGrid = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 44) Then
            Me.SmallTableLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 45) Then
            Me.WizardIntro = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 46) Then
            Me.RadioGrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 47) Then
            Me.OptionMapData = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 48) Then
            Me.OptionHydro35 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 49) Then
            Me.OptionNOAA = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 50) Then
            Me.OptionExistingPts = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 51) Then
            Me.OptionCoeff = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 52) Then
            Me.OptionCoeffBDE = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 53) Then
            Me.OptionCoeffPoly = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 54) Then
            Me.Label1 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 55) Then
            Me.Label2 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 56) Then
            Me.Btn1Back = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 57) Then
            Me.Btn1Next = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 58) Then
            Me.Btn1Finish = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 59) Then
            Me.Btn1WizCancel = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 60) Then
            Me.Hydro35Tab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 61) Then
            Me.Hydro35Label1 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 62) Then
            Me.Hydro35Label2 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 63) Then
            Me.Hydro35Table = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 64) Then
            Me.Hydro35Label3 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 65) Then
            Me.Btn2Back = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 66) Then
            Me.Btn2Next = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 67) Then
            Me.Btn2Finish = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 68) Then
            Me.Btn2WizCancel = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 69) Then
            Me.NOAATab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 70) Then
            Me.NOAATable = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 71) Then
            Me.NOAALabel3 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 72) Then
            Me.Btn3Back = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 73) Then
            Me.Btn3Next = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 74) Then
            Me.Btn3Finish = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 75) Then
            Me.Btn3WizCancel = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 76) Then
            Me.ExistingPtsTab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 77) Then
            Me.ExistingBox = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 78) Then
            Me.ExistingLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 79) Then
            Me.ExistingIDFTable = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 80) Then
            Me.ExistingIDFLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 81) Then
            Me.Btn4Apply = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 82) Then
            Me.Btn4Clear = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 83) Then
            Me.Btn4Import = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 84) Then
            Me.Btn4Back = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 85) Then
            Me.Btn4Next = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 86) Then
            Me.Btn4Finish = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 87) Then
            Me.Btn4WizCancel = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 88) Then
            Me.CoeffTab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 89) Then
            Me.CoeffBox = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 90) Then
            Me.CoeffLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 91) Then
            Me.CoeffTable = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 92) Then
            Me.BtnCoeffApply = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 93) Then
            Me.BtnCoeffClear = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 94) Then
            Me.BtnCoeffBack = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 95) Then
            Me.BtnCoeffNext = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 96) Then
            Me.BtnCoeffFinish = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 97) Then
            Me.BtnCoeffCancel = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 98) Then
            Me.PrecipTab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 99) Then
            Me.PrecipTable = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 100) Then
            Me.PrecipLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 101) Then
            Me.btnPrecipImport = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 102) Then
            Me.BtnPrecipClear = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 103) Then
            Me.BtnPrecipApply = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 104) Then
            Me.StormTab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 105) Then
            Me.TreeView = CType(target,System.Windows.Controls.TreeView)
            Return
        End If
        If (connectionId = 106) Then
            Me.MenuActivate = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 107) Then
            Me.SCSStorms = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 108) Then
            Me.TreeSCS = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 109) Then
            Me.Index01 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 110) Then
            Me.Index02 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 111) Then
            Me.Index03 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 112) Then
            Me.Index04 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 113) Then
            Me.Index05 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 114) Then
            Me.Index06 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 115) Then
            Me.IDFStorms = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 116) Then
            Me.TreeIDF = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 117) Then
            Me.Index07 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 118) Then
            Me.Index08 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 119) Then
            Me.Index09 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 120) Then
            Me.Index10 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 121) Then
            Me.Index11 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 122) Then
            Me.Index12 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 123) Then
            Me.Huff1 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 124) Then
            Me.TreeHuff1 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 125) Then
            Me.Index13 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 126) Then
            Me.Index14 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 127) Then
            Me.Index15 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 128) Then
            Me.Index16 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 129) Then
            Me.Huff2 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 130) Then
            Me.TreeHuff2 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 131) Then
            Me.Index17 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 132) Then
            Me.Index18 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 133) Then
            Me.Huff3 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 134) Then
            Me.TreeHuff3 = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 135) Then
            Me.Index19 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 136) Then
            Me.Index20 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 137) Then
            Me.Custom = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 138) Then
            Me.TreeCustom = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 139) Then
            Me.Index21 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 140) Then
            Me.Index22 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 141) Then
            Me.Index23 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 142) Then
            Me.Index24 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 143) Then
            Me.Index25 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 144) Then
            Me.Index26 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 145) Then
            Me.Index27 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 146) Then
            Me.Index28 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 147) Then
            Me.Index29 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 148) Then
            Me.Index30 = CType(target,System.Windows.Controls.TreeViewItem)
            Return
        End If
        If (connectionId = 149) Then
            Me.StackPanelIndex = CType(target,System.Windows.Controls.StackPanel)
            Return
        End If
        If (connectionId = 150) Then
            Me.Year000 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 151) Then
            Me.Year001 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 152) Then
            Me.Year002 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 153) Then
            Me.Year003 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 154) Then
            Me.Year005 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 155) Then
            Me.Year010 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 156) Then
            Me.Year025 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 157) Then
            Me.Year050 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 158) Then
            Me.Year100 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 159) Then
            Me.YearAll = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 160) Then
            Me.StormTable = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 161) Then
            Me.MenuExportStormGrid = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 162) Then
            Me.ChartBorder = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 163) Then
            Me.StormChart = CType(target,C1.WPF.C1Chart.C1Chart)
            Return
        End If
        If (connectionId = 164) Then
            Me.StormLegend = CType(target,C1.WPF.C1Chart.C1ChartLegend)
            Return
        End If
        If (connectionId = 165) Then
            Me.MenuSaveStorm = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 166) Then
            Me.ChartTitleStorm = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 167) Then
            Me.btnStormApply = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 168) Then
            Me.btnStormClear = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 169) Then
            Me.btnStormImport = CType(target,System.Windows.Controls.Button)
            Return
        End If
        Me._contentLoaded = True
    End Sub
End Class
