' Keeps a five-slot recent-projects list, with full paths in My.Settings (MrfFilePath0 newest to
' MrfFilePath4 oldest) and their file names shown in RecentProjList. Projects open from that list
' or from the application's activation arguments, and both routes go through OpenHysProject.
' OpenHysProject reinitializes state, loads the file, rebuilds storm arrays, grids and charts,
' then clears the wait cursor that the list click handler set. The remaining handlers export or
' copy FlexGrid contents, set or clear the canvas background image, paste manual hydrograph
' values, toggle the chart's numeric grid and build the quick-results grid. The table-grid
' selection is tracked in HydSelections and in HNo, a 1-based row number that OpenHysProject turns
' back into grid row HNo - 1.
Imports System.IO
Imports Microsoft.Win32
Imports System.Deployment.Application
Imports System.Data
Imports C1.WPF.FlexGrid
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class MainWindow
    Inherits Window

#Region "Declarations"

#End Region 'Declarations

#Region "File Open & Close Forms"

    ''' <summary>
    ''' Moves HysFilePath to slot 0 and shifts the newer entries down by one. Select Case takes the
    ''' first slot whose path equals HysFilePath, so entries older than that slot stay where they
    ''' are. Example: with slots A,B,C,D,E, opening C gives C,A,B,D,E. A path in no slot falls to
    ''' Case Else, which gives F,A,B,C,D, and E is discarded. RecentProjList must already hold five
    ''' items, because indexes up to 4 are written.
    ''' </summary>
    Public Sub UpdateMRF()
        ' Match on slot 0 means the project is already newest, so neither the settings nor the
        ' list change.
        Select Case HysFilePath
            Case My.Settings.MrfFilePath0
                'No MRF update needed
            Case My.Settings.MrfFilePath1
                'Switch file positions
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = HysFilePath
                'Populate Recent File List
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = System.IO.Path.GetFileName(HysFilePath)
            Case My.Settings.MrfFilePath2
                'Switch file positions
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = HysFilePath
                'Populate Recent File List
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = System.IO.Path.GetFileName(HysFilePath)
            Case My.Settings.MrfFilePath3
                'Switch file positions
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = HysFilePath
                'Populate Recent File List
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = System.IO.Path.GetFileName(HysFilePath)
            Case My.Settings.MrfFilePath4
                'Switch file positions
                My.Settings.MrfFilePath4 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = HysFilePath
                'Populate Recent File List
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = System.IO.Path.GetFileName(HysFilePath)
            Case Else
                'Switch file positions
                My.Settings.MrfFilePath4 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = HysFilePath
                'Populate Recent File List
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = System.IO.Path.GetFileName(HysFilePath)
        End Select
    End Sub

    ''' <summary>
    ''' Opens the clicked recent project. Any click count other than one only closes the menu and
    ''' clears the selection.
    ''' </summary>
    Private Sub RecentProjList_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles RecentProjList.MouseLeftButtonUp
        'Why not just use MouseLeftButtonDown
        If e.ClickCount <> 1 Then
            CType(Ribbon.ApplicationMenu, RibbonMenuButton).IsDropDownOpen = False
            RecentProjList.SelectedIndex = -1
            Exit Sub
        End If

        CType(Ribbon.ApplicationMenu, RibbonMenuButton).IsDropDownOpen = False
        ' Runs while HysFilePath and HysFilename still describe the current project, before the
        ' switch below.
        SaveProjectDialog()

        ' These are kept so that a blank slot can put the current project back.
        Dim PrevFilePath As String = HysFilePath
        Dim PrevFilename As String = HysFilename

        'Open Project
        Select Case RecentProjList.SelectedIndex
            Case 0
                HysFilePath = My.Settings.MrfFilePath0
                HysFilename = System.IO.Path.GetFileName(My.Settings.MrfFilePath0.ToString)
            Case 1
                HysFilePath = My.Settings.MrfFilePath1
                HysFilename = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
            Case 2
                HysFilePath = My.Settings.MrfFilePath2
                HysFilename = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
            Case 3
                HysFilePath = My.Settings.MrfFilePath3
                HysFilename = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
            Case 4
                HysFilePath = My.Settings.MrfFilePath4
                HysFilename = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
            Case Else
                RecentProjList.SelectedIndex = -1
                Exit Sub
        End Select

        ' A blank slot loads nothing and keeps the current project.
        If String.IsNullOrEmpty(HysFilePath) Then
            HysFilePath = PrevFilePath
            HysFilename = PrevFilename
            RecentProjList.SelectedIndex = -1
            Exit Sub
        End If

        ' The wait cursor stays until OpenHysProject resets Mouse.OverrideCursor to Nothing at its
        ' end.
        Mouse.OverrideCursor = Cursors.Wait ' Wait cursor 'This could be worthwhile in other procedures.
        RecentProjList.SelectedIndex = -1 'Force Open event 'Adding .Refresh doesn't release control from the items
        'removes items from dropdown... with list,then more, then less items does not add them back.

        OpenHysProject()
    End Sub

    ''' <summary>
    ''' Opens the project at HysFilePath, as the recent-projects list and the file association do.
    ''' </summary>
    Private Sub OpenHysProject()
        ' StartUp runs before OpenProjectFile, so the load starts from freshly initialized
        ' variables.
        StartUp() 'Initialize Variables   
        labelContent = "Label"
        ShowPlanLabels = True

        '' -- Open .hys Project File -- ''
        OpenProjectFile() ' Open Project File

        '' !!! Make sure storm files are updated befor populating storm combo boxes !!! ''
        BuildStormArrays() 'this must occur before S.Edit form opens

        ' Rebuilt after the load so that it reads the current Idf and ActiveP values.
        SetupQuickResultsGrid()

        DragSelector = False 'deiniitalize
        CanvasSelectorMU() 'Clear any selection box
        IsDragging = False 'deiniitalize
        ImHit = False 'deiniitalize

        ' Index 0 through MaxSelections is cleared, so HydSelections must hold MaxSelections + 1
        ' entries.
        For X = 0 To MaxSelections
            HydSelections(X) = 0 'deselect selected rows
        Next

        'Refresh UI
        RefreshBasinModel(True)
        SetUpTableGrid()
        GetNextHydrograph()
        ' HNo is 1-based and grid rows are 0-based, which matches HNo = BottomRow + 1 in
        ' GridTable_SelectionChanged.
        GridTable.Select(HNo - 1, 0, True)
        ChooseInputTab()
        SetupChartList()
        SetupYearRadButs()
        RefreshDesStormCombo()

        Initialize()

        ' The background image name comes from BGImageFilename as it stands after the load.
        StatusBarBGImageName.Text = BGImageFilename
        ' A project that has just loaded is marked as having no unsaved project-file changes.
        INeedSaved.ProjectFile = False
        Mouse.OverrideCursor = Nothing

    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnHelp.Click
        GetHelp()
    End Sub

#End Region 'File Open & Close Forms

#Region "Export Grids and CopyQuickResults"

    ''' <summary>
    ''' Gridname must be the x:Name of a C1FlexGrid that PrimaryGrid can find by name. The format
    ''' follows the extension of the chosen file in any letter case, and any other name is
    ''' saved as HTML. A cancelled dialog writes nothing.
    ''' </summary>
    Public Sub ExportGrid(Gridname As String)
        ' DirectCast throws InvalidCastException if the named element is not a C1FlexGrid. If
        ' FindName finds nothing, the result is Nothing and Save then throws.
        Dim FlexGridToExport As C1FlexGrid = DirectCast(PrimaryGrid.FindName(Gridname), C1FlexGrid)
        Dim fileDialog As New SaveFileDialog()
        fileDialog.Filter = "Csv files (*.csv)|*.csv|Txt files (*.txt)|*.txt|Html files (*.html)|*.html"
        If fileDialog.ShowDialog() = True Then
            ' OpenFile creates or truncates the chosen file before the format is picked, and Using
            ' closes the stream even if Save throws.
            Using stream = fileDialog.OpenFile
                ' SafeFileName is the name without its folder, so only its ending selects the
                ' format and the dialog's filter index is ignored.
                If fileDialog.SafeFileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                    FlexGridToExport.Save(stream, FileFormat.Csv)
                ElseIf fileDialog.SafeFileName.EndsWith(".txt", StringComparison.OrdinalIgnoreCase) Then
                    FlexGridToExport.Save(stream, FileFormat.Text)
                Else
                    FlexGridToExport.Save(stream, FileFormat.Html)
                End If
            End Using
        End If
    End Sub

    Private Sub MenuExportTableGrid_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuExportTableGrid.Click
        ExportGrid("GridTable")
    End Sub

    Private Sub MenuExportHydGrid_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuExportHydGrid.Click
        ExportGrid("ChartGrid")
    End Sub

    Private Sub MenuCopyQuickResultsGrid_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuCopyQuickResultsGrid.Click
        ' Selects the whole data range, from row 0, column 0 to the last row and column, so that
        ' Copy puts every cell on the clipboard and not only the user's selection.
        GridQuickResults.Select(0, 0, GridQuickResults.Rows.Count - 1, GridQuickResults.Columns.Count - 1, False)
        GridQuickResults.Copy()
    End Sub

#End Region 'Export Grids and CopyQuickResults

#Region "Recent Project List"

    ''' <summary>
    ''' Removes the entry at the selected index from the recent list. Later entries shift up one
    ''' slot and slot 4 is blanked. Example: A,B,C,D,E with index 1 removed gives A,C,D,E,"". Only
    ''' the list items from that index onward are rewritten, because those above it do not change.
    ''' </summary>
    Private Sub MenuRecentProjList_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuRecentProjList.Click
        ' Read before the selection is cleared, since setting SelectedIndex to -1 overwrites it.
        ' An index of -1 or any other value outside 0 to 4 matches no case and changes nothing.
        Dim index As Integer = RecentProjList.SelectedIndex
        RecentProjList.SelectedIndex = -1

        Select Case index
            Case 0
                My.Settings.MrfFilePath0 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                ' Path.GetFileName of an empty string returns an empty string, so the blanked slot
                ' shows no text.
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                RecentProjList.Items(0) = System.IO.Path.GetFileName(My.Settings.MrfFilePath0.ToString)
                Exit Sub
            Case 1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                RecentProjList.Items(1) = System.IO.Path.GetFileName(My.Settings.MrfFilePath1.ToString)
                Exit Sub
            Case 2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                RecentProjList.Items(2) = System.IO.Path.GetFileName(My.Settings.MrfFilePath2.ToString)
                Exit Sub
            Case 3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                RecentProjList.Items(3) = System.IO.Path.GetFileName(My.Settings.MrfFilePath3.ToString)
                Exit Sub
            Case 4
                My.Settings.MrfFilePath4 = ""
                RecentProjList.Items(4) = System.IO.Path.GetFileName(My.Settings.MrfFilePath4.ToString)
                Exit Sub
        End Select


    End Sub

#End Region 'Recent Project List

#Region "Background Image"

    Public Sub OpenBGImageDialog()
        Dim OpenFileDialogInstance As New OpenFileDialog()
        OpenFileDialogInstance.DefaultExt = ".jpg"
        OpenFileDialogInstance.Filter = "PNG (.png)|*.png|JPEG (.jpg)|*.jpg|Bitmap (.bmp)|*.bmp"
        ' ShowDialog returns a Nullable Boolean, and a cancelled dialog gives False, so nothing
        ' changes.
        Dim result? As Boolean = OpenFileDialogInstance.ShowDialog
        If result = True Then
            Dim ImgBrush_Surf As New ImageBrush
            ' The absolute Uri comes from the full chosen path. Stretch.Uniform scales the image
            ' to fit the canvas and keeps its aspect ratio.
            ImgBrush_Surf.ImageSource = New BitmapImage(New Uri(OpenFileDialogInstance.FileName, UriKind.Absolute))
            ImgBrush_Surf.Stretch = Stretch.Uniform
            Canvas1.Background = ImgBrush_Surf
            BGImageFilename = System.IO.Path.GetFileName(OpenFileDialogInstance.FileName)
            BGImageFilePath = OpenFileDialogInstance.FileName
            ' BGImageOn is the flag that MenuBackClear checks before it resets anything.
            BGImageOn = True
            StatusBarBGImageName.Text = BGImageFilename
        End If
    End Sub

    Private Sub MenuBackIn_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuBackIn.Click
        OpenBGImageDialog()
    End Sub

    ''' <summary>
    ''' Acts only while an image is on. It clears the name, the path and the status text together
    ''' and restores a plain white canvas.
    ''' </summary>
    Private Sub MenuBackClear_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuBackClear.Click
        If BGImageOn = True Then
            BGImageOn = False
            BGImageFilename = Nothing
            BGImageFilePath = Nothing
            StatusBarBGImageName.Text = ""
            Canvas1.Background = New SolidColorBrush(Colors.White)
        End If
    End Sub

    Private Sub ButBGImage_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles ButBGImage.Click
        ' Opens the button's context menu on a normal left click instead of waiting for a right
        ' click.
        ButBGImage.ContextMenu.IsEnabled = True
        ButBGImage.ContextMenu.IsOpen = True
    End Sub

#End Region ' Background Image

#Region "C1 FlexGrid"

    ''' <summary>
    ''' Pastes clipboard contents into manualTable and then reformats column 1 of every row, not
    ''' only the pasted rows.
    ''' </summary>
    Private Sub MenuManualPasteHyd_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuManualPasteHyd.Click
        manualTable.Paste()
        For X = 0 To manualTable.Rows.Count - 1
            ' Val reads the leading number and stops at the first character it cannot parse. "12.5
            ' x" becomes 12.5 and text with no leading number becomes 0, which is then formatted
            ' with UnitFormat.
            manualTable(X, 1) = Format(Val(manualTable(X, 1)), UnitFormat)
        Next

    End Sub

#End Region 'C1 FlexGrid

#Region "C1Grid Table"

    ''' <summary>
    ''' Records which hydrographs are selected as 1-based row numbers in HydSelections, and sets HNo
    ''' to the 1-based bottom row of the selection.
    ''' </summary>
    Private Sub GridTable_SelectionChanged(ByVal sender As Object, ByVal e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles GridTable.SelectionChanged

        TurnOffSelectorRect()

        ' X and Y are not declared here, so this handler and others in the class use the same
        ' variables.
        Y = 0
        If GridTable.Selection.TopRow <> GridTable.Selection.BottomRow Then
            ' Y counts every row in the range. Rows past MaxSelections are skipped, and a row
            ' whose HydType is empty leaves its slot unchanged rather than closing the gap.
            ' Example: grid rows 2 to 4, all typed, give HydSelections(1..3) = 3, 4, 5.
            For X = GridTable.Selection.TopRow To GridTable.Selection.BottomRow
                Y = Y + 1
                If Y <= MaxSelections And HydType(X + 1) <> "" Then
                    HydSelections(Y) = X + 1
                End If
            Next
        Else
            ' A single-row selection writes only slot 1, and slots 2 and above keep their earlier
            ' values.
            HydSelections(1) = GridTable.Selection.BottomRow + 1
        End If
        HNo = GridTable.Selection.BottomRow + 1
        ChooseInputTab()

    End Sub

#End Region 'C1Grid Table

#Region "Chart and Events Grid Tab"

    ''' <summary>
    ''' With the numeric grid on, the chart and the grid each span one row so that they share the
    ''' space. With it off, the chart spans both rows and the grid collapses. The layout is the same
    ''' whether or not ChartButPond is checked, and PlotHyd redraws the chart after the layout
    ''' update.
    ''' </summary>
    Private Sub C1ChartNumericBut_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles C1ChartNumericBut.Click
        ChartGridOn = C1ChartNumericBut.IsChecked
        If ChartButPond.IsChecked = True Then
            If ChartGridOn = True Then
                Grid.SetRowSpan(ChartBorder, 1)
                Grid.SetRowSpan(ChartGridBorder, 1)
                ChartGridBorder.Visibility = Windows.Visibility.Visible
            Else
                Grid.SetRowSpan(ChartBorder, 2)
                Grid.SetRowSpan(ChartGridBorder, 2)
                ChartGridBorder.Visibility = Windows.Visibility.Collapsed
            End If
            ChartBorder.UpdateLayout()
        Else
            If ChartGridOn = True Then
                Grid.SetRowSpan(ChartBorder, 1)
                Grid.SetRowSpan(ChartGridBorder, 1)
                ChartGridBorder.Visibility = Windows.Visibility.Visible
            Else
                Grid.SetRowSpan(ChartBorder, 2)
                Grid.SetRowSpan(ChartGridBorder, 2)
                ChartGridBorder.Visibility = Windows.Visibility.Collapsed
            End If
            ChartBorder.UpdateLayout()
        End If
        PlotHyd()
    End Sub

    ''' <summary>
    ''' Opens a project passed as the first activation argument, which is expected in URI form.
    ''' Nothing runs when the application received no activation arguments.
    ''' </summary>
    Public Sub OpenFromFileAssoc()
        If System.AppDomain.CurrentDomain.SetupInformation.ActivationArguments IsNot Nothing Then
            Try
                ' get the project file from the activation arguments
                Dim args As String() = System.AppDomain.CurrentDomain.SetupInformation.ActivationArguments.ActivationData
                Dim startFolder As String = args(0)

                ' The Uri constructor throws on a string that is not a valid URI, and the empty
                ' Catch then drops the error.
                Dim u As Uri = New Uri(startFolder)
                ' Only file URIs set the path. LocalPath turns an escaped URI back into an
                ' ordinary file-system path.
                If u.IsFile Then
                    HysFilePath = Path.GetFullPath(u.LocalPath)
                    HysFilename = System.IO.Path.GetFileName(u.LocalPath)
                End If
                ' EndsWith with no comparison argument is case-sensitive, so a name ending in
                ' ".HYS" is not opened.
                If HysFilename.EndsWith(".hys") Then
                    OpenHysProject()
                End If

            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub MenuLicenseMgr_Click(sender As Object, e As RoutedEventArgs) Handles MenuLicenseMgr.Click
        ' ShowDialog is modal, so Initialize runs only after the license window closes.
        ' OpenHysProject also finishes with this call.
        Dim RegisterWindow As Register = New Register
        RegisterWindow.ShowDialog()
        Initialize()
    End Sub

#End Region 'Chart and Events Grid Tab

#Region "Quick Results Grid"

    ''' <summary>
    ''' Builds one row for each active return period between 1 and Idf, so the row count equals the
    ''' number of true ActiveP entries. Example: with Idf = 3 and ActiveP = True, False, True, the
    ''' grid gets two rows, labelled GetReturnPeriod(1) and GetReturnPeriod(3).
    ''' </summary>
    Public Sub SetupQuickResultsGrid()
        GridQuickResults.Rows.Clear()
        For X = 1 To Idf
            If ActiveP(X) Then GridQuickResults.Rows.Add(New Row())
        Next

        With GridQuickResults
            ' Header text is written to header row 1, so the grid must have at least two
            ' column-header rows. vbCr splits each label onto two lines, which is why this row is
            ' made taller.
            .ColumnHeaders.Rows(1).Height = "40"
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(1).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(2).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).IsReadOnly = True
            .Columns(1).IsReadOnly = True
            .Columns(2).IsReadOnly = True
            .ColumnHeaders(1, 0) = "Qpk" & vbCr & "(" & UnitQ & ")"
            .ColumnHeaders(1, 1) = "Tpk" & vbCr & "(min)"
            .ColumnHeaders(1, 2) = "Volume" & vbCr & "(" & UnitVol & ")"
            .TopLeftCells(1, 0) = "Ret Pd" & vbCr & "(Yrs)"
            .TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Center
            Y = 0
            For X = 1 To Idf
                If ActiveP(X) Then
                    ' Y counts only the active periods, so row Y - 1 is the next added row even
                    ' when ActiveP has gaps.
                    Y = Y + 1
                    .RowHeaders(Y - 1, 0) = GetReturnPeriod(X)
                    .Rows(Y - 1).Height = "24"
                End If
            Next
        End With

        ' Auto-sizes from column 2 to the last column, then makes column 2 a star width so that it
        ' takes the space left over.
        GridQuickResults.AutoSizeColumns(2, GridQuickResults.Columns.Count - 1, 0)
        GridQuickResults.Columns(2).MinWidth = 20
        GridQuickResults.Columns(2).Width = New GridLength(1, GridUnitType.Star)
    End Sub

#End Region 'Quick Results Grid

End Class 'MainWindow
