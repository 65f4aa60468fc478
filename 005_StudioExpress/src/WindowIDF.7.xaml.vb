Partial Public Class WindowIDF
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Set once InitializeComponent has loaded the markup. A later call then returns at once, so
    ''' LoadComponent never runs twice on one instance. The resource path
    ''' "/StudioExpress;component/windows/windowidf.xaml" ties loading to the assembly name
    ''' StudioExpress and to that file location. Renaming either makes LoadComponent throw because
    ''' the resource cannot be found.
    ''' </summary>
    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/StudioExpress;component/windows/windowidf.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    ''' <summary>
    ''' The XAML loader calls this once for each named element while LoadComponent runs, passing the
    ''' element's id and the object it created. Each id maps to exactly one field, and the method
    ''' returns right after assigning it. CType throws InvalidCastException if the created element's
    ''' type differs from the field's type. Changing an element's type in the markup therefore needs
    ''' the same change to the field declaration.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' Ids run from 1 to 96 in the same order as the field declarations above. Adding, removing
        ' or reordering named elements in the markup shifts every id after that point, and this
        ' table has to follow.
        If (connectionId = 1) Then
            ' Unlike the other ids, id 1 targets a field of the window's own type rather than a
            ' child control.
            Me.IDFCurves = CType(target,StudioExpress.WindowIDF)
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
            Me.RainMap = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 10) Then
            Me.btnRainMaps = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 11) Then
            Me.groupHyd = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 12) Then
            Me.btnNew = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 13) Then
            Me.NOAA = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 14) Then
            Me.btnNOAA = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 15) Then
            Me.groupy = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 16) Then
            Me.btnPrint = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 17) Then
            Me.btnHelpIDF = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 18) Then
            Me.Precipitation = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonTab)
            Return
        End If
        If (connectionId = 19) Then
            Me.groupPrecipFile = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 20) Then
            Me.btnOpenPrecip = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 21) Then
            Me.btnSavePrecip = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 22) Then
            Me.btnNOAAPrecip = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 23) Then
            Me.groupPrint = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonGroup)
            Return
        End If
        If (connectionId = 24) Then
            Me.btnPrecipPrint = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        If (connectionId = 25) Then
            Me.btnHelpPrecip = CType(target,Microsoft.Windows.Controls.Ribbon.RibbonButton)
            Return
        End If
        ' The ribbon ends at id 25. From id 26 onward every id is an element inside MainTab.
        If (connectionId = 26) Then
            Me.MainTab = CType(target,System.Windows.Controls.TabControl)
            Return
        End If
        If (connectionId = 27) Then
            Me.IDFTab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 28) Then
            Me.IdfGrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 29) Then
            Me.ChartTitle = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 30) Then
            Me.IDFChart = CType(target,C1.WPF.C1Chart.C1Chart)
            Return
        End If
        If (connectionId = 31) Then
            Me.IDFLegend = CType(target,C1.WPF.C1Chart.C1ChartLegend)
            Return
        End If
        If (connectionId = 32) Then
            Me.MenuSaveIDF = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 33) Then
            Me.TableBox = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 34) Then
            Me.TableLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 35) Then
            Me.IDFTable = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 36) Then
            Me.MenuExportIDFGrid = CType(target,System.Windows.Controls.MenuItem)
            Return
        End If
        If (connectionId = 37) Then
            Me.SmallTableLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        ' Ids 38 to 52 make up the first wizard page: the data-source radio buttons inside
        ' RadioGrid, two labels and that page's navigation buttons.
        If (connectionId = 38) Then
            Me.WizardIntro = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 39) Then
            Me.RadioGrid = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 40) Then
            Me.OptionMapData = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 41) Then
            Me.OptionHydro35 = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 42) Then
            Me.OptionNOAA = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 43) Then
            Me.OptionExistingPts = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 44) Then
            Me.OptionCoeff = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 45) Then
            Me.OptionCoeffBDE = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 46) Then
            Me.OptionCoeffPoly = CType(target,System.Windows.Controls.RadioButton)
            Return
        End If
        If (connectionId = 47) Then
            Me.Label1 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 48) Then
            Me.Label2 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 49) Then
            Me.Btn1Back = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 50) Then
            Me.Btn1Next = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 51) Then
            Me.Btn1Finish = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 52) Then
            Me.Btn1WizCancel = CType(target,System.Windows.Controls.Button)
            Return
        End If
        ' Ids 53 to 61 make up the page with Hydro35Table and its navigation buttons.
        If (connectionId = 53) Then
            Me.Hydro35Tab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 54) Then
            Me.Hydro35Label1 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 55) Then
            Me.Hydro35Label2 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 56) Then
            Me.Hydro35Table = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 57) Then
            Me.Hydro35Label3 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 58) Then
            Me.Btn2Back = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 59) Then
            Me.Btn2Next = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 60) Then
            Me.Btn2Finish = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 61) Then
            Me.Btn2WizCancel = CType(target,System.Windows.Controls.Button)
            Return
        End If
        ' Ids 62 to 68 make up the page with NOAATable. It has one label, NOAALabel3, where the
        ' Hydro35 page has three.
        If (connectionId = 62) Then
            Me.NOAATab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 63) Then
            Me.NOAATable = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 64) Then
            Me.NOAALabel3 = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 65) Then
            Me.Btn3Back = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 66) Then
            Me.Btn3Next = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 67) Then
            Me.Btn3Finish = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 68) Then
            Me.Btn3WizCancel = CType(target,System.Windows.Controls.Button)
            Return
        End If
        ' Ids 69 to 80 make up the existing-points page. It adds Apply, Clear and Import buttons
        ' in front of the usual navigation buttons.
        If (connectionId = 69) Then
            Me.ExistingPtsTab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 70) Then
            Me.ExistingBox = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 71) Then
            Me.ExistingLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 72) Then
            Me.ExistingIDFTable = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 73) Then
            Me.ExistingIDFLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 74) Then
            Me.Btn4Apply = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 75) Then
            Me.Btn4Clear = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 76) Then
            Me.Btn4Import = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 77) Then
            Me.Btn4Back = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 78) Then
            Me.Btn4Next = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 79) Then
            Me.Btn4Finish = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 80) Then
            Me.Btn4WizCancel = CType(target,System.Windows.Controls.Button)
            Return
        End If
        ' Ids 81 to 90 make up the coefficient page. It has Apply and Clear but no Import, unlike
        ' the existing-points page.
        If (connectionId = 81) Then
            Me.CoeffTab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 82) Then
            Me.CoeffBox = CType(target,System.Windows.Controls.Border)
            Return
        End If
        If (connectionId = 83) Then
            Me.CoeffLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 84) Then
            Me.CoeffTable = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 85) Then
            Me.BtnCoeffApply = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 86) Then
            Me.BtnCoeffClear = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 87) Then
            Me.BtnCoeffBack = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 88) Then
            Me.BtnCoeffNext = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 89) Then
            Me.BtnCoeffFinish = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 90) Then
            Me.BtnCoeffCancel = CType(target,System.Windows.Controls.Button)
            Return
        End If
        ' Ids 91 to 96 make up the precipitation tab. It has import, clear and apply buttons but
        ' no wizard navigation.
        If (connectionId = 91) Then
            Me.PrecipTab = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 92) Then
            Me.PrecipTable = CType(target,C1.WPF.FlexGrid.C1FlexGrid)
            Return
        End If
        If (connectionId = 93) Then
            Me.PrecipLabel = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 94) Then
            Me.btnPrecipImport = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 95) Then
            Me.BtnPrecipClear = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 96) Then
            Me.BtnPrecipApply = CType(target,System.Windows.Controls.Button)
            Return
        End If
        ' This is reached only when connectionId matches none of 1 to 96. The loaded flag is set
        ' here, so a later InitializeComponent call returns without loading the markup.
        Me._contentLoaded = true
    End Sub
End Class
