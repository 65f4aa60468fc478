Imports C1.WPF.FlexGrid
Imports HydroCalcs
Imports C1.WPF.C1Chart
Imports System.IO
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports C1.WPF
Imports System.Windows.Threading
Imports VeldaTix.MasterConvert
Imports System.Deployment.Application
Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub MenuSave_Click(sender As Object, e As RoutedEventArgs) Handles MenuSave.Click

        If My.Settings.IsReg = False Then
            Dim RegisterDlg As New Register
            RegisterDlg.ShowDialog()
        Else
            ' VB treats an empty string as equal to Nothing here, so a blank name or path also
            ' falls through to the save dialog.
            If HysFilename <> Nothing And HysFilePath <> Nothing Then
                SaveProjectFileNew()
            Else
                SaveDialog()
            End If
        End If

    End Sub
    Private Sub MenuOpen_Click(sender As Object, e As RoutedEventArgs) Handles MenuOpen.Click

        ' Registered users are offered a save of the current project before it is replaced;
        ' unregistered users go straight to the open dialog.
        If My.Settings.IsReg = True Then
            SaveProjectDialog()
        End If

        Call OpenHysDialog()

    End Sub
    Public Sub OpenHysDialog()

        Dim ofd As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()

        ofd.DefaultExt = ".hys"
        ofd.Filter = "VeldaTix file (.hys)|*.hys|Hydrographs file (.gpw)|*.gpw"

        ' Call the ShowDialog method to show the dialog box.
        Dim result? As Boolean = ofd.ShowDialog()

        ' Process open file dialog box results
        If result = True Then

            ' Open document
            Dim filename As String
            ' Only a name ending in ".gpw" (any case) takes the legacy branch; anything else is
            ' opened as a project file.
            If ofd.FileName.EndsWith(".gpw", StringComparison.OrdinalIgnoreCase) Then
                filename = ofd.FileName
                GpwFilename = System.IO.Path.GetFileName(ofd.FileName)
                GPWFilePath = ofd.FileName
                ' The imported model has no project file yet, so Save asks for one instead of
                ' writing over the project opened before.
                HysFilePath = ""
                Call MainMod.StartUp()
                labelContent = "Label"
                ShowPlanLabels = True ' necessary in order for map to load
                Call OpenGPWFile()

                If ModelHasBeenModified = False Then

                    ' before adding icons, put at 0 coordinates
                    Array.Clear(XCoord, 0, MaxHyd + 1) ' set all the icons to the 0 position
                    Array.Clear(YCoord, 0, MaxHyd + 1) '    in case they did not load from the file
                    PlanSlider.Value = 1

                    Call ArrangeIcons()

                    'get rid of map icons (but not data)
                    For X = MaxHyd To 1 Step -1
                        RemoveIconImage(X)
                    Next

                    For X = 1 To MaxHyd
                        ' Empty slots get no icon.
                        If HydType(X) <> "" Then AddNewIcon(X)
                    Next

                    DrawConnections()
                    TurnOffSelectorRect()

                    SizeCanvas()
                End If
            Else
                filename = ofd.FileName
                HysFilename = System.IO.Path.GetFileName(ofd.FileName)
                HysFilePath = System.IO.Path.GetFullPath(ofd.FileName)
                Call MainMod.StartUp()
                labelContent = "Label"
                ShowPlanLabels = True ' necessary in order for map to load
                Call OpenProjectFile()
            End If

            BuildStormArrays()
            SetupQuickResultsGrid()

            DragSelector = False
            CanvasSelectorMU() ' exits drag mode
            IsDragging = False
            ImHit = False

            ' The bound is inclusive, so MaxSelections + 1 entries are cleared.
            For X = 0 To MaxSelections
                HydSelections(X) = 0 ' clears all selections
            Next

            RefreshBasinModel(True)
            SetUpTableGrid()
            GetNextHydrograph()
            ' Grid rows are zero-based and hydrograph numbers start at 1, so HNo 3 selects row 2;
            ' this relies on HNo as left by GetNextHydrograph.
            GridTable.Select(HNo - 1, 0, True)
            ChooseInputTab()

            SetupChartList()
            SetupYearRadButs()
            RefreshDesStormCombo()
            Initialize()

            StatusBarBGImageName.Text = BGImageFilename
            ' Freshly loaded data counts as saved.
            INeedSaved.ProjectFile = False
        End If

    End Sub

End Class
