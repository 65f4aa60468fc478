Imports System.Windows.Controls.Primitives
Imports System.Xml.Serialization
Imports C1.WPF.FlexGrid
Imports Microsoft.Win32
Imports System.Windows
Imports C1.WPF
Imports C1.WPF.C1Chart
Imports System.Windows.Controls
Imports System.Windows.Shapes

Partial Public Class MainWindow
    Inherits Window

#Region "Start and project"

    ''' <summary>
    ''' Start-up: the version for the title and the .stx header, the units saved at the last exit,
    ''' the recent-projects list, then a new project on every page.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        AppVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString(3)
        GoMetric = My.Settings.GoMetric
        InitializeUnits()
        UpdateMRF()
        ' A page is laid out only while it is shown, so each is shown once to give its plot grid a
        ' size; the canvases then take those sizes as after a resize.
        For Page = MainTab.Items.Count - 1 To 0 Step -1
            MainTab.SelectedIndex = Page
            MainTab.UpdateLayout()
        Next
        MainWindow_SizeChanged(Me, Nothing)
        ' The view gives each grid one column-header row. The output grids' Setup routines
        ' write a units row under the captions, and the groundwater grid a third row below that.
        For Each OutputGrid As C1FlexGrid In {ChOutputGrid, WrOutputGrid, OrOutputGrid, InOutputGrid, HyOutputGrid, GwOutputGrid}
            OutputGrid.ColumnHeaders.Rows.Add(New Row())
        Next
        GwOutputGrid.ColumnHeaders.Rows.Add(New Row())
        NewProject()
    End Sub

    ''' <summary>
    ''' Starts over: Startup resets every array and loads the IDF and precipitation data, then each
    ''' page is set up as after opening a project.
    ''' </summary>
    Sub NewProject()
        Call Startup()
        StormIndex = 0
        For SharedIndex = 1 To NoStorms
            If ActiveStorm(SharedIndex) = True Then
                StormIndex = SharedIndex
                Exit For
            End If
        Next SharedIndex
        STXFilename = ""
        STXFilePath = ""
        ProjTitle = "New Project"
        SetWindowTitle()

        SetupChannelInputGrid()
        SetupChOutputGrid()
        ChNo = 1
        BtnChSection.IsChecked = True
        BtnChRating.IsChecked = False
        UpdateChInputGrid()
        UpdateChList()
        PlotDirectorCh()

        SetupWeirInputGrid()
        SetupWeirOutputGrid()
        WrNo = 1
        WeirView = 0
        BtnWeirSection.IsChecked = True
        BtnWeirRating.IsChecked = False
        UpdateWrInputGrid()
        UpdateWrList()
        PlotDirectorWr()

        SetupOrifInputGrid()
        SetupOrifOutputGrid()
        OrNo = 1
        OrView = 0
        BtnOrSection.IsChecked = True
        BtnOrRating.IsChecked = False
        UpdateOrifInputGrid()
        UpdateOrList()
        PlotDirectorOr()

        SetupInInputGrid()
        SetupInOutputGrid()
        InNo = 1
        InletView = True
        InletCurbView = 0
        InletDropCurbView = 0
        InletDropGrateView = 0
        BtnInSection.IsChecked = True
        BtnInRating.IsChecked = False
        UpdateInInputGrid()
        UpdateInList()
        PlotDirectorIn()

        SetupHyInputGrid()
        SetupHyOutputGrid()
        HyNo = 1
        UpdateHyInputGrid()
        UpdateHydList()
        PlotHy()
        UpdateHyOutputGrid()

        SetupGWInputGrid()
        SetupGwOutputGrid()
        GwNo = 1
        BtnGwSection.IsChecked = True
        BtnGwFxFy.IsChecked = False
        BtnGwStageStor.IsChecked = False
        UpdateGwInputGrid()
        UpdateGwList()
        PlotRetPondDiagram()

        Ribbon.SelectedIndex = 0
        MainTab.SelectedIndex = 0
        INeedSaved = False
    End Sub

    ''' <summary>
    ''' Puts STXFilePath first among the five recent projects (My.Settings.MrfFilePath0-4) and
    ''' refills RecentProjList, one item a slot.
    ''' </summary>
    Public Sub UpdateMRF()
        Dim Paths As New List(Of String) From {My.Settings.MrfFilePath0, My.Settings.MrfFilePath1,
            My.Settings.MrfFilePath2, My.Settings.MrfFilePath3, My.Settings.MrfFilePath4}
        If STXFilePath <> "" Then
            Paths.Remove(STXFilePath)
            Paths.Insert(0, STXFilePath)
            My.Settings.MrfFilePath0 = Paths(0)
            My.Settings.MrfFilePath1 = Paths(1)
            My.Settings.MrfFilePath2 = Paths(2)
            My.Settings.MrfFilePath3 = Paths(3)
            My.Settings.MrfFilePath4 = Paths(4)
        End If
        RecentProjList.Items.Clear()
        For SharedIndex = 0 To 4
            RecentProjList.Items.Add(System.IO.Path.GetFileName(If(Paths(SharedIndex), "")))
        Next
    End Sub

    Private Sub MenuNew_Click(sender As Object, e As RoutedEventArgs) Handles MenuNew.Click
        ' As with Open, only a registered copy is asked to save first.
        If My.Settings.IsReg = True Then SaveProjectDialog()
        NewProject()
    End Sub

    Private Sub MenuSave_Click(sender As Object, e As RoutedEventArgs) Handles MenuSave.Click
        ' Saving needs a registered copy, as in SaveProjectDialog.
        If My.Settings.IsReg = False Then
            Dim r As New Register
            r.ShowDialog()
            Exit Sub
        End If
        If MainMod.STXFilename <> Nothing And MainMod.STXFilePath <> Nothing Then
            SaveProjectFile()
        Else
            SaveDialog()
        End If
    End Sub

    Private Sub MenuSaveAs_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveAs.Click
        If My.Settings.IsReg = False Then
            Dim r As New Register
            r.ShowDialog()
            Exit Sub
        End If
        SaveDialog()
    End Sub

    Private Sub MenuLicenseMgr_Click(sender As Object, e As RoutedEventArgs) Handles MenuLicenseMgr.Click
        Dim r As New Register
        r.ShowDialog()
        SetWindowTitle()
    End Sub

#End Region

End Class
