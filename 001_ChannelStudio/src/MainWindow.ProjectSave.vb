Imports System.IO
Imports System.Globalization
Imports Microsoft.Win32
Imports Microsoft.Windows.Controls.Ribbon

Partial Public Class MainWindow
    Inherits Window

#Region "New, Save and the recent projects"
    ''' <summary>
    ''' Closes the current project: the model, the backgrounds, the TIN, the grids and the views
    ''' start again as they do when the program starts.
    ''' </summary>
    Public Sub NewProject()
        StartUp()
        ' Blanking the name and path means a later Yes in SaveProjectDialog goes through
        ' SaveDialog, so the new project is never written over the file of the project just
        ' closed.
        CSFilename = ""
        CSFilePath = ""
        ProjTitle = "New Project"

        ' The background map flag and both canvas brushes are set back here, so no image or
        ' surface from the closed project stays drawn behind the new one.
        ClearTINSurface()
        BackMapOn = False
        Canvas1.Background = Brushes.White
        CanvasPl.Background = Brushes.GhostWhite
        SetSliders()

        ' Every interaction mode flag is cleared, so a click on the new plan does not carry on an
        ' add, edit, drag or pan begun in the closed project.
        ImAddingReach = False
        ImEditingReach = False
        ImAddingSections = False
        ImEditingSection = False
        ImAddingIneffL = False
        ImAddingIneffR = False
        ImAddingControlPt = False
        IsDragging = False
        IsPanning = False
        Canvas1.Cursor = Cursors.Arrow
        ButUndo.IsEnabled = False
        ButRedo.IsEnabled = False
        'the options a project file keeps, as the window starts them
        RadACEq.IsChecked = True
        CheckSuperCrit.IsChecked = False
        CheckIneff.IsChecked = True
        CheckAutoOverbank.IsChecked = False

        ' Each grid is built by its Setup call before any Update call fills it, and the order
        ' matters because an Update writes into the rows and columns its Setup created.
        SetupReachInputGrid()
        UpdateReachInputGrid()
        SetupSectionInputGrid()
        SetupFlowInputGrid()
        UpdateFlowInputGrid()
        SetupQuickResultsGrid()
        UpdateSecList()
        NothingToPlot("Section")

        ' yMax follows from the x range and the canvas ratio so the plan keeps the canvas shape.
        ' For example, xMin 0, xMax 1000 and a ratio of 2 give yMax = yMin + 500. DrawingExtents
        ' and RefreshPlan then draw with these values.
        xMin = DefxMin
        xMax = DefxMax
        yMin = DefyMin
        yMax = yMin + ((xMax - xMin) / CanvasSizeRatio)
        DrawingExtents()
        RefreshPlan()
        TabModel.IsSelected = True
        TabReaches.IsSelected = True
        Initialize()
        ' INeedSaved is cleared last, so the fresh project counts as unchanged whatever the calls
        ' above set.
        INeedSaved = False
    End Sub

    Private Sub MenuNew_Click(sender As Object, e As RoutedEventArgs) Handles MenuNew.Click
        ' SaveProjectDialog and SaveDialog only ever set LetsCancel to True, so it is reset before
        ' the prompt and again after a cancel, leaving it False for the next caller.
        LetsCancel = False
        SaveProjectDialog()
        If LetsCancel Then
            LetsCancel = False
            Exit Sub
        End If
        NewProject()
    End Sub

    ''' <summary>
    ''' Offers to save a changed project before it is closed. Cancel, or a cancelled file dialog,
    ''' sets LetsCancel so that the caller keeps the project open.
    ''' </summary>
    Public Sub SaveProjectDialog()
        ' An unchanged project returns at once without a prompt, and LetsCancel keeps whatever the
        ' caller set.
        If INeedSaved = False Then Exit Sub
        If CSFilename <> "" Then
            Msg = "Do you want to save changes to " & CSFilename & "?"
        Else
            Msg = "Do you want to save this project?"
        End If

        ' No is not handled in the Select, so it closes without saving and leaves LetsCancel
        ' False, and the caller goes ahead.
        Select Case MessageBox.Show(Msg, "Save Project", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            Case MessageBoxResult.Cancel
                LetsCancel = True
            Case MessageBoxResult.Yes
                ' An unregistered copy is offered the Register dialog and saves only once registered.
                If Not My.Settings.IsReg Then
                    Dim dlg As New Register
                    dlg.ShowDialog()
                    ' If the copy is still unregistered after the dialog, this returns without
                    ' saving and without setting LetsCancel, so the caller still goes on.
                    If Not My.Settings.IsReg Then Exit Sub
                End If
                ' A project with both a name and a path is saved in place. Otherwise the user is
                ' asked where to save it.
                If CSFilename <> "" And CSFilePath <> "" Then
                    SaveProjectFileNew()
                Else
                    SaveDialog()
                End If
        End Select
    End Sub

    Public Sub SaveDialog()
        Dim dlg As New SaveFileDialog
        dlg.DefaultExt = ".chs"
        dlg.Filter = "Channel Studio file (.chs)|*.chs"
        ' The dialog starts with the current file name, which is blank for a project that has
        ' never been saved.
        dlg.FileName = CSFilename

        If dlg.ShowDialog = True Then
            ' CSFilename keeps only the name for prompts and the recent list, while CSFilePath
            ' keeps the full path that SaveProjectFileNew opens.
            CSFilename = Path.GetFileName(dlg.FileName)
            CSFilePath = dlg.FileName
            SaveProjectFileNew()
        Else
            ' A cancelled dialog sets LetsCancel, so a New or Open waiting on this prompt stops
            ' and the project stays open.
            LetsCancel = True
        End If
    End Sub

    ''' <summary>
    ''' Writes the project to CSFilePath, one value a line, in exactly the order OpenProjectFile
    ''' reads it. The lines that OpenProjectFile reads into PIn are the headers written here.
    ''' </summary>
    Public Sub SaveProjectFileNew()
        Dim F As Integer
        ' Inv is used only where several numbers share one line (the station,elevation pairs and
        ' the TIN points and faces). Single values go through PutLine in the current culture.
        Dim Inv As CultureInfo = CultureInfo.InvariantCulture
        Dim LastPt As Integer

        Try
            Mouse.OverrideCursor = Cursors.Wait
            F = FreeFile()
            ' OpenMode.Output creates the file or empties an existing one, so everything that
            ' follows replaces the old contents.
            FileOpen(F, CSFilePath, OpenMode.Output)
            PutLine(F, "Channel Studio Project " & AppVersion)
            PutLine(F, ProjTitle)
            PutLine(F, GoMetric)
            PutLine(F, ProfName(1))
            PutLine(F, ProfName(2))
            PutLine(F, ProfName(3))
            PutLine(F, "Drawing")
            PutLine(F, "Channel, Overbank, Section Length, Section Number")
            PutLine(F, ChThickness)
            PutLine(F, OverBThickness)
            PutLine(F, SecLen)
            PutLine(F, SecCirRad)

            ' The reach count comes before the reach blocks so the reader knows how many to read.
            ' Each block is a "Reach n" header followed by 13 values.
            PutLine(F, TotRch)
            For X = 1 To TotRch
                PutLine(F, "Reach " & X.ToString)
                PutLine(F, XcrdR(X))
                PutLine(F, YcrdR(X))
                PutLine(F, XcrdRD(X))
                PutLine(F, YcrdRD(X))
                PutLine(F, XCrdRPI(X))
                PutLine(F, YCrdRPI(X))
                PutLine(F, BearingR(X))
                PutLine(F, BearingRPt(X))
                PutLine(F, AngR(X))
                PutLine(F, AngRPt(X))
                PutLine(F, Rlc(X))
                PutLine(F, ChRlc(X))
                PutLine(F, DnsRn(X))
            Next

            PutLine(F, "Sections")
            ' The section count comes first, then StartHG and three known elevations, indexed 1 to
            ' 3 like ProfName and the three flows of each section.
            PutLine(F, TotSec)
            PutLine(F, StartHG)
            PutLine(F, KnownEl(1))
            PutLine(F, KnownEl(2))
            PutLine(F, KnownEl(3))

            For X = 1 To TotSec
                PutLine(F, "Section " & X.ToString)
                PutLine(F, RiverSta(X))
                PutLine(F, XcrdST(X))
                PutLine(F, YcrdST(X))
                PutLine(F, XcrdSCL(X))
                PutLine(F, YcrdSCL(X))
                PutLine(F, XcrdSB(X))
                PutLine(F, YcrdSB(X))
                PutLine(F, XcrdSC(X))
                PutLine(F, YcrdSC(X))
                PutLine(F, SecId(X))
                PutLine(F, SectionType(X))
                PutLine(F, ChType(X))
                PutLine(F, CLSta(X))
                PutLine(F, ChBWidth(X))
                PutLine(F, SideSlopeL(X))
                PutLine(F, SideSlopeR(X))
                PutLine(F, ChDepth(X))
                PutLine(F, ChInvEl(X))
                PutLine(F, NvLOB(X))
                PutLine(F, NvCh(X))
                PutLine(F, NvROB(X))
                PutLine(F, RlLOB(X))
                PutLine(F, RlCh(X))
                PutLine(F, RlROB(X))
                PutLine(F, BStaL(X))
                PutLine(F, BStaR(X))
                PutLine(F, CContr(X))
                PutLine(F, CExp(X))
                ' Index 0 and index 1 of each ineffective array are written as two separate lines
                ' for each side.
                PutLine(F, StaInEffL(0, X))
                PutLine(F, StaInEffL(1, X))
                PutLine(F, StaInEffR(0, X))
                PutLine(F, StaInEffR(1, X))

                ' Every slot up to the last point in use is written, so empty slots between points
                ' come back where they were. The reader parses "station,elevation" with Val.
                PutLine(F, "Station, Elevation")
                ' A slot counts as used when its station or its elevation is non-zero. If slots 1
                ' to 5 and 8 hold points, LastPt is 8 and slots 6 and 7 are written as "0,0".
                LastPt = 0
                For Y = 1 To MaxSecPts
                    If StaEl(Y, 0, X) <> 0 Or StaEl(Y, 1, X) <> 0 Then LastPt = Y
                Next
                PutLine(F, LastPt)
                For Y = 1 To LastPt
                    ' The invariant culture writes a period as the decimal point, which Val reads.
                    ' A comma decimal would clash with the comma that separates the two values.
                    PutLine(F, StaEl(Y, 0, X).ToString(Inv) & "," & StaEl(Y, 1, X).ToString(Inv))
                Next

                ' Only a bridge section writes this block. Every one of the MaxPiers pier slots is
                ' written as two lines, whether or not it is in use.
                If SectionType(X) = "Bridge" Then
                    PutLine(F, "Bridge")
                    PutLine(F, BrWid(X))
                    PutLine(F, HCrdEl(X))
                    PutLine(F, LCrdEl(X))
                    PutLine(F, StaAbL(X))
                    PutLine(F, StaAbR(X))
                    PutLine(F, AbutSl(X))
                    For Y = 1 To MaxPiers
                        PutLine(F, PierStaWid(Y, 0, X))
                        PutLine(F, PierStaWid(Y, 1, X))
                    Next
                End If

                ' BrWid and HCrdEl are written at the start of the bridge, culvert and weir blocks
                ' alike. The rest of the culvert block follows in a fixed order.
                If SectionType(X) = "Culvert" Then
                    PutLine(F, "Culvert")
                    PutLine(F, BrWid(X))
                    PutLine(F, HCrdEl(X))
                    PutLine(F, InvD(X))
                    PutLine(F, InvU(X))
                    PutLine(F, SLInv(X))
                    PutLine(F, PRise(X))
                    PutLine(F, PSpan(X))
                    PutLine(F, CuShape(X))
                    PutLine(F, Nb(X))
                    PutLine(F, CulvMat(X))
                    PutLine(F, InlEdge(X))
                    PutLine(F, CLStaCulv(X))
                End If

                If SectionType(X) = "Weir" Then
                    PutLine(F, "Weir")
                    PutLine(F, BrWid(X))
                    PutLine(F, HCrdEl(X))
                End If

                ' The three flows close every section, after whichever structure block applied.
                PutLine(F, "Flows")
                For Y = 1 To 3
                    PutLine(F, ChFlow(Y, X))
                Next
            Next

            PutLine(F, "Friction Slope Method")
            PutLine(F, FrSlMethod)
            PutLine(F, "Options")
            ' Each option is written as the result of comparing its checked state with True, so a
            ' checked box writes True.
            PutLine(F, CheckSuperCrit.IsChecked = True)
            PutLine(F, CheckIneff.IsChecked = True)

            PutLine(F, "Labels")
            ' The label count comes first, then six lines for each label: position, text, font
            ' family name, size and colour text.
            PutLine(F, LbIndex)
            For L = 1 To LbIndex
                PutLine(F, MyLabel(L).X)
                PutLine(F, MyLabel(L).Y)
                PutLine(F, MyLabel(L).Text)
                PutLine(F, MyLabel(L).FName.Source)
                PutLine(F, MyLabel(L).FSize)
                PutLine(F, MyLabel(L).FColor.ToString)
            Next

            ' After the DXF flag, name and path come the plan extents, the same xMin to yMax that
            ' NewProject resets.
            PutLine(F, "Background")
            PutLine(F, "DXF")
            PutLine(F, DXFBackOn)
            PutLine(F, DXFFilename)
            PutLine(F, DXFFilePath)
            PutLine(F, xMin)
            PutLine(F, xMax)
            PutLine(F, yMin)
            PutLine(F, yMax)

            ' The image background has its own extents, separate from the plan extents above.
            PutLine(F, "Image")
            PutLine(F, BackMapOn)
            PutLine(F, BGImageFilename)
            PutLine(F, BGImageFilePath)
            PutLine(F, MapxMin)
            PutLine(F, MapxMax)
            PutLine(F, MapyMin)
            PutLine(F, MapyMax)

            ' The reach names and ineffective flags come near the end in the same order as their
            ' blocks. Their counts are the TotRch and TotSec written earlier, so no new count is
            ' written.
            PutLine(F, "Reach Names")
            For X = 1 To TotRch
                PutLine(F, ReachId(X))
            Next
            PutLine(F, "Ineffective Areas")
            For X = 1 To TotSec
                PutLine(F, "Section " & X.ToString)
                PutLine(F, InEffLB(X))
                PutLine(F, InEffRB(X))
            Next

            ' Scour writes three lines for each section with no per-section header, so the reader
            ' relies on TotSec to stay in step.
            PutLine(F, "Scour")
            For X = 1 To TotSec
                PutLine(F, ScourD50(X))
                PutLine(F, ScourPierShp(X))
                PutLine(F, ScourAbutShp(X))
            Next

            ' The reader takes the point and face block only under a header that starts with "TIN".
            If SurfaceON Then
                PutLine(F, "TIN Surface")
            Else
                PutLine(F, "No Surface")
            End If
            ' SurfaceON is also written as a value after the header. The surface block follows
            ' only when it is on.
            PutLine(F, SurfaceON)
            If SurfaceON Then
                PutLine(F, SurfName)
                PutLine(F, "Extents")
                PutLine(F, xMin3DS)
                PutLine(F, yMin3DS)
                PutLine(F, xMax3DS)
                PutLine(F, yMax3DS)
                PutLine(F, "Points")
                ' The count is UBound, and points are written from index 1, so index 0 is never
                ' saved. Each point line is "index x y z" separated by spaces.
                PutLine(F, UBound(TINary3d))
                For L = 1 To UBound(TINary3d)
                    PutLine(F, L.ToString & " " & TINary3d(L).X.ToString(Inv) & " " & TINary3d(L).Y.ToString(Inv) & " " & TINary3d(L).Z.ToString(Inv))
                Next
                PutLine(F, "Faces")
                ' Each face is written as its three values, separated by spaces, in the invariant
                ' culture.
                PutLine(F, UBound(TINOrder))
                For L = 1 To UBound(TINOrder)
                    PutLine(F, TINOrder(L).X.ToString(Inv) & " " & TINOrder(L).Y.ToString(Inv) & " " & TINOrder(L).Z.ToString(Inv))
                Next
                ' The two display states are saved as words so the reader can set both toggles
                ' back.
                If TINDark.IsChecked = True Then PutLine(F, "Dark") Else PutLine(F, "Light")
                If TINVisibility.IsChecked = True Then PutLine(F, "Visible") Else PutLine(F, "Hidden")
            End If

            PutLine(F, "LandXML Background")
            PutLine(F, XMLBackOn)
            If XMLBackOn Then
                PutLine(F, XMLMinX)
                PutLine(F, XMLMinY)
                PutLine(F, XMLMaxX)
                PutLine(F, XMLMaxY)
                PutLine(F, "Lines")
                ' The count is the upper bound of the second dimension. Each line is written as
                ' its two endpoints, four values, and each circle as seven values.
                PutLine(F, UBound(XMLL, 2))
                For X = 1 To UBound(XMLL, 2)
                    PutLine(F, XMLL(1, X).X)
                    PutLine(F, XMLL(1, X).Y)
                    PutLine(F, XMLL(2, X).X)
                    PutLine(F, XMLL(2, X).Y)
                Next
                PutLine(F, "Circles")
                PutLine(F, UBound(XMLC, 2))
                For X = 1 To UBound(XMLC, 2)
                    For Y = 1 To 7
                        PutLine(F, XMLC(Y, X))
                    Next
                Next
            End If

            PutLine(F, "Auto Overbank Reach Lengths")
            PutLine(F, CheckAutoOverbank.IsChecked = True)
            ' INeedSaved, the recent list and the title are updated only after the last line is
            ' written, so an exception leaves the project marked as changed and only shows its
            ' message.
            FileClose(F)

            INeedSaved = False
            UpdateMRF()
            SetWindowTitle()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' The Finally block closes the file and restores the cursor whether the save succeeded
            ' or failed.
            FileClose(F)
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' One value a line, as text in the current culture, which is how LineInput's conversions read
    ''' it back ("True"/"False" for a Boolean, an empty line for Nothing).
    ''' </summary>
    Private Sub PutLine(F As Integer, Value As Object)
        ' A Nothing value still takes a line, so the reader stays in step with the line count.
        ' CStr uses the current culture, so 1.5 under a comma-decimal culture writes "1,5".
        If Value Is Nothing Then
            PrintLine(F, "")
        Else
            PrintLine(F, CStr(Value))
        End If
    End Sub

    ''' <summary>
    ''' Moves CSFilePath to the top of the recent projects list (My.Settings.MrfFilePath0-4), or
    ''' adds it there and drops the fifth.
    ''' </summary>
    Public Sub UpdateMRF()
        ' The cases are tried from slot 0 down, and the first match wins. For a path in slot 2:
        ' slot 2 takes slot 1, slot 1 takes slot 0, and slot 0 takes the path. Slots 3 and 4 stay
        ' as they were.
        Select Case CSFilePath
            Case My.Settings.MrfFilePath0
                ' already at the top
            Case My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = CSFilePath
            Case My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = CSFilePath
            Case My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = CSFilePath
            ' A new path, or one found only in slot 4, shifts every slot down by one. The old slot
            ' 4 is lost, so the path ends up only at the top.
            Case Else
                My.Settings.MrfFilePath4 = My.Settings.MrfFilePath3
                My.Settings.MrfFilePath3 = My.Settings.MrfFilePath2
                My.Settings.MrfFilePath2 = My.Settings.MrfFilePath1
                My.Settings.MrfFilePath1 = My.Settings.MrfFilePath0
                My.Settings.MrfFilePath0 = CSFilePath
        End Select
        ShowRecentProjects()
    End Sub

    Private Sub ShowRecentProjects()
        ' Items 0 to 4 are replaced, not added, so the list must already hold five entries. An
        ' empty setting shows as a blank entry.
        RecentProjList.Items(0) = Path.GetFileName(My.Settings.MrfFilePath0.ToString)
        RecentProjList.Items(1) = Path.GetFileName(My.Settings.MrfFilePath1.ToString)
        RecentProjList.Items(2) = Path.GetFileName(My.Settings.MrfFilePath2.ToString)
        RecentProjList.Items(3) = Path.GetFileName(My.Settings.MrfFilePath3.ToString)
        RecentProjList.Items(4) = Path.GetFileName(My.Settings.MrfFilePath4.ToString)
    End Sub

    ''' <summary>
    ''' A single click opens the project listed there, after the save prompt.
    ''' </summary>
    Private Sub RecentProjList_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles RecentProjList.MouseLeftButtonUp
        ' The index is read before the selection is cleared, so the same entry can be clicked
        ' again. The menu closes even when the click is ignored.
        Dim I As Integer = RecentProjList.SelectedIndex
        CType(Ribbon.ApplicationMenu, RibbonMenuButton).IsDropDownOpen = False
        RecentProjList.SelectedIndex = -1
        ' Only a single click with an entry selected goes on.
        If e.ClickCount <> 1 Or I < 0 Then Exit Sub

        ' The array order matches list positions 0 to 4, so the selected index picks the matching
        ' setting.
        Dim FilePath As String = {My.Settings.MrfFilePath0, My.Settings.MrfFilePath1, My.Settings.MrfFilePath2,
                                  My.Settings.MrfFilePath3, My.Settings.MrfFilePath4}(I)
        If FilePath = "" Then Exit Sub

        LetsCancel = False
        SaveProjectDialog()
        If LetsCancel Then
            LetsCancel = False
            Exit Sub
        End If
        ' NewProject blanks CSFilePath, so the path is set after it and before OpenProjectFile,
        ' which reads from CSFilePath.
        NewProject()
        CSFilePath = FilePath
        CSFilename = Path.GetFileName(FilePath)
        OpenProjectFile()
        Initialize()
        ResultsAreCurrent = False
    End Sub

    ''' <summary>
    ''' The list's context menu removes the selected project from the recent list.
    ''' </summary>
    Private Sub MenuRecentProjList_Click(sender As Object, e As RoutedEventArgs) Handles MenuRecentProjList.Click
        Dim I As Integer = RecentProjList.SelectedIndex
        RecentProjList.SelectedIndex = -1
        If I < 0 Then Exit Sub
        If I <= 0 Then My.Settings.MrfFilePath0 = My.Settings.MrfFilePath1
        If I <= 1 Then My.Settings.MrfFilePath1 = My.Settings.MrfFilePath2
        If I <= 2 Then My.Settings.MrfFilePath2 = My.Settings.MrfFilePath3
        If I <= 3 Then My.Settings.MrfFilePath3 = My.Settings.MrfFilePath4
        My.Settings.MrfFilePath4 = ""
        ' The settings are saved at once, so the removal is kept after the program closes.
        My.Settings.Save()
        ShowRecentProjects()
    End Sub
#End Region

#Region "Licence"
    Private Sub MenuLicenseMgr_Click(sender As Object, e As RoutedEventArgs) Handles MenuLicenseMgr.Click
        Dim dlg As New Register
        dlg.ShowDialog()
        ' The title is refreshed after the dialog closes, whatever its outcome.
        SetWindowTitle()
    End Sub
#End Region

#Region "Import"
    ''' <summary>
    ''' Asks for the file of the import that ImportType names, shows the Import window for its
    ''' columns and options, and runs the import. "Survey" is one file with the reach points (CU)
    ''' and the section points (RS, XS, LOB, ROB): it takes the section columns and imports both.
    ''' A point cloud ("Surface") is read by the caller. ImportType is "" when nothing is imported.
    ''' </summary>
    Public Sub OpenImportDialog()
        Dim dlg As New OpenFileDialog
        ' Only RASGIS offers the .sdf filter. Every other import type is offered comma-delimited
        ' text.
        If ImportType = "RASGIS" Then
            dlg.DefaultExt = ".sdf"
            dlg.Filter = "RAS GIS Export File (.sdf)|*.sdf|All files (*.*)|*.*"
        Else
            dlg.DefaultExt = ".csv"
            dlg.Filter = "Comma delimited file (.csv, .txt)|*.csv;*.txt|All files (*.*)|*.*"
        End If
        ' ShowDialog returns a nullable Boolean, so both False and Nothing count as a cancel.
        ' ImportType is blanked to tell the caller nothing was imported.
        If dlg.ShowDialog <> True Then
            ImportType = ""
            Exit Sub
        End If
        ImportFilename = dlg.FileName
        ImportFileTitle = Path.GetFileName(dlg.FileName)

        ' The survey case is remembered before ImportType is changed to "Sections", so the Import
        ' window shows the section columns.
        Dim Survey As Boolean = (ImportType = "Survey")
        If Survey Then ImportType = "Sections"
        Dim ImportDlg As New Import
        ImportDlg.Owner = Me
        ImportDlg.ShowDialog()

        ' ImportType is read again after the window closes. Any value not listed, including "",
        ' imports nothing.
        Select Case ImportType
            Case "Reach"
                ImportReaches(ImportFilename)
            Case "Sections"
                If Survey Then ImportReaches(ImportFilename)
                ' After the reach import of a survey, ImportType is checked again. If it has
                ' become empty by then, the section import is skipped.
                If ImportType <> "" Then ImportSections(ImportFilename)
            Case "RASGIS"
                ImportRASGIS(ImportFilename)
        End Select
    End Sub

    Private Sub ButImport_Click(sender As Object, e As RoutedEventArgs) Handles ButImport.Click
        ' Left click opens the import menu, which WPF otherwise opens only on right click.
        ButImport.ContextMenu.IsEnabled = True
        ButImport.ContextMenu.IsOpen = True
    End Sub

    Private Sub MenuImportSurvey_Click(sender As Object, e As RoutedEventArgs) Handles MenuImportSurvey.Click
        ImportType = "Survey"
        OpenImportDialog()
        ' These three steps run after OpenImportDialog whether or not anything was imported.
        Initialize()
        INeedSaved = True
        ResultsAreCurrent = False
    End Sub
#End Region

End Class
