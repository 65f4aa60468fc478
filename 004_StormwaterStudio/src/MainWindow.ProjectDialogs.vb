' Manages the File tab's five-entry recent-projects list and the save prompt shown before another
' project is loaded. The list items mirror the settings slots MrfFilePath0 to MrfFilePath4 by
' index, and removing an entry shifts every later slot up one place. Opening a project, whether
' from the list or from the file dialog, follows the same order: offer to save the current
' project, reset with NewProject, set the file name and path fields, read the file, then run
' Initialize. After loading, it clears INeedSaved.ProjectFile, sets ResultsAreCurrent to False and
' redraws with RefreshPlan. SaveProjectDialog clears the unsaved-changes flag only when the user
' declines, or when a save ends with both a name and a path.
Imports System.IO
Imports Microsoft.Windows.Controls.Ribbon
Imports System.Windows
Imports System.Windows.Input
Imports System.Deployment.Application
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits Window

#Region " FILE TAB - RECENT FILES LIST  "
    '---------------------------------------------------------------------------------------------
    'Deal with projects already included on the Recents list
    '---------------------------------------------------------------------------------------------
    Private Sub MenuRecentProjList_Click(sender As Object, e As RoutedEventArgs) Handles MenuRecentProjList.Click

        Dim I As Integer = RecentProjList.SelectedIndex 'item that was just removed
        RecentProjList.SelectedIndex = -1 'reset

        ' Each Case copies every later slot up by one and rewrites only the list items at or after
        ' the removed index. For example, removing index 1 from entries A, B, C, D, E leaves A, C,
        ' D, E and an empty slot 4.
        Select Case I
            Case 0
                My.Settings.MrfFilePath0 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                ' Path.GetFileName of an empty string returns an empty string, so item 4 stays in
                ' the list as blank text rather than being removed.
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = Path.GetFileName(My.Settings.MrfFilePath0.ToString)

            Case 1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)

            Case 2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)

            Case 3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)

            Case 4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)

        End Select


    End Sub

    ''' <summary>
    ''' A single click opens the chosen entry; any other click count only closes the menu and clears
    ''' the selection.
    ''' </summary>
    Private Sub RecentProjList_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles RecentProjList.MouseLeftButtonUp

        If e.ClickCount() = 1 Then
            MainRibbon.ApplicationMenu.IsDropDownOpen = False 'tell ApplicationMenu to close
            ' Indexes outside 0 to 4 have no settings slot, and returning here skips both the save
            ' prompt and the NewProject reset.
            If RecentProjList.SelectedIndex < 0 Or RecentProjList.SelectedIndex > 4 Then
                RecentProjList.SelectedIndex = -1
                Return
            End If
            ' The save prompt must run before NewProject, which replaces the current project.
            SaveProjectDialog() 'save current project
            NewProject() 'close current project and initialize app to new

            ' An invalid selection has already returned before the prompt, so the Case Else exit
            ' is only a fallback.
            Select Case RecentProjList.SelectedIndex
                Case 0
                    SwsFilePath = My.Settings.MrfFilePath0
                    SwsFilename = Path.GetFileName(My.Settings.MrfFilePath0.ToString)
                Case 1
                    SwsFilePath = My.Settings.MrfFilePath1
                    SwsFilename = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                Case 2
                    SwsFilePath = My.Settings.MrfFilePath2
                    SwsFilename = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                Case 3
                    SwsFilePath = My.Settings.MrfFilePath3
                    SwsFilename = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                Case 4
                    SwsFilePath = My.Settings.MrfFilePath4
                    SwsFilename = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                Case Else
                    'save dialog will have asked about saving
                    RecentProjList.SelectedIndex = -1
                    Return
            End Select

            Mouse.OverrideCursor = Cursors.Wait
            ' The selection is cleared only after the path has been read from the slot it pointed
            ' to.
            RecentProjList.SelectedIndex = -1
            ' A blank slot, such as an emptied entry, skips OpenProjectFile, but Initialize and
            ' the later steps still run on the reset project.
            If SwsFilename <> "" And SwsFilePath <> "" Then Call OpenProjectFile()
            Call Initialize()  'new project initialization
            ' A freshly loaded project counts as unchanged, and ResultsAreCurrent is set to False
            ' so results are not treated as matching the loaded data.
            INeedSaved.ProjectFile = False
            ResultsAreCurrent = False
            RefreshPlan()
            Mouse.OverrideCursor = Nothing
        Else
            MainRibbon.ApplicationMenu.IsDropDownOpen = False 'tell ApplicationMenu to close
            RecentProjList.SelectedIndex = -1
            Return
        End If

    End Sub


    ''' <summary>
    ''' The user is asked only when INeedSaved.ProjectFile is set; answering No clears the flag so
    ''' the same changes are not offered for saving again.
    ''' </summary>
    Public Sub SaveProjectDialog()
        '-----------------------------------------------------------------------
        'Query whether to save existing file before opening new one.
        '-----------------------------------------------------------------------

        If INeedSaved.ProjectFile = True Then
            If SwsFilename <> "" Then
                Msg = "Do you want to save changes to " + SwsFilename + "?"
            Else
                Msg = "Do you want to save this project?"
            End If

            Dim result As Object = MessageBox.Show(Msg, "Stormwater Studio", MessageBoxButton.YesNo, MessageBoxImage.Question)
            Select Case result
                Case MessageBoxResult.No
                    INeedSaved.ProjectFile = False
                    'just carry on
                Case MessageBoxResult.Yes
                    ' An unregistered copy shows the Register dialog instead of saving, and the
                    ' unsaved-changes flag stays set.
                    If My.Settings.IsReg = False Then
                        Dim RegisterF = New Register
                        RegisterF.ShowDialog() 'register class
                    Else
                        ' VB treats Nothing as an empty string when comparing Strings, so this
                        ' checks that both the name and the path are non-empty; otherwise
                        ' SaveDialog asks for a location.
                        If SwsFilename <> Nothing And SwsFilePath <> Nothing Then
                            SaveProjectFile()
                        Else
                            SaveDialog()
                        End If
                        ' This is checked again after saving: if SaveDialog left the name or the
                        ' path empty, the project stays marked as needing a save.
                        If SwsFilename <> Nothing And SwsFilePath <> Nothing Then INeedSaved.ProjectFile = False
                    End If
            End Select
        Else
            'OK to carry on.  No need to save project
        End If
    End Sub

    Private Sub MenuOpen_Click(sender As Object, e As RoutedEventArgs) Handles MenuOpen.Click
        ' Unregistered users are not asked to save before picking a file.
        If My.Settings.IsReg = True Then SaveProjectDialog()
        OpenSwsDialog()
    End Sub

    Public Sub OpenSwsDialog()
        '---------------------------------------------------------------------------------------------
        'Construct a file dialog to retrieve a Sws file
        '---------------------------------------------------------------------------------------------
        Dim OFD As New OpenFileDialog
        OFD.DefaultExt = ".sws"
        OFD.Filter = "Stormwater Studio file (.sws)|*.sws|Storm Sewers file (.stm)|*.stm"

        ' ShowDialog returns a nullable Boolean, and cancelling gives False, so nothing below runs
        ' and the open project is kept.
        Dim Result? As Boolean = OFD.ShowDialog

        If Result = True Then 'Suppresses warning that may be thrown when Result is Nothing.
            ' The reset happens only after a file has been chosen, so cancelling never discards
            ' the current project.
            NewProject() 'Reset current session so we're ready to receive a project
            ' This extension test ignores case. Any other name goes to OpenProjectFile.
            If OFD.FileName.EndsWith(".stm", System.StringComparison.OrdinalIgnoreCase) Then
                ' A .stm file is read by OpenSTMFile through the Stm name and path fields; the Sws
                ' fields are not set in this branch.
                StmFilename = System.IO.Path.GetFileName(OFD.FileName)
                StmFilePath = OFD.FileName
                OpenSTMFile()
                ShowInletDesignSettings() ' an old .stm file brings its minimum Tc

            Else
                SwsFilename = Path.GetFileName(OFD.FileName)
                SwsFilePath = OFD.FileName
                OpenProjectFile()
            End If

            ' Both file types go through the same post-load steps as the recent-list path,
            ' whichever reader was used.
            Call Initialize() 'new project initialization
            INeedSaved.ProjectFile = False
            ResultsAreCurrent = False
            RefreshPlan()
        End If

        Return
    End Sub

#End Region

End Class
