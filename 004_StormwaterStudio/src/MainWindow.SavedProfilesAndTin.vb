' Code-behind for part of the main window: it picks which help drawing to show for the line and
' inlet input grids, and applies inlet-edge and outfall combobox edits to the per-line arrays
' before redrawing the active tab. It also keeps a saved-profiles list, converts the canvas into a
' background image, switches the surface view mode, imports or clears the proposed and existing
' TIN surfaces, and starts control-point placement. LineNo (the current line) and SelSet (the
' selected lines, with zero entries meaning empty) are shared by nearly every handler. For saved
' profiles, an item's position in SavedProfList must match its slot in ProfName and SelSetSaved,
' and index 0 is always the "Saved Profiles" header item.
Option Strict Off
Option Explicit On

Imports System.Environment
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Media3D
Imports System.Windows.Shapes
Imports System.Windows.Documents

Partial Public Class MainWindow
    Inherits Window


#Region "Line Input: Inlets"


    ' Set Inlet Help Image
    Private Sub SetInletHelpImage(ByVal row As Integer)

        ' Every image in the inlet group is hidden first, so at most one is visible when the
        ' method ends, and all stay hidden when there is no current line (LineNo 0) or when the
        ' inlet type or edge matches no case.
        Manhole.Visibility = Visibility.Hidden
        CurbInlet.Visibility = Visibility.Hidden
        GrateInlet.Visibility = Visibility.Hidden
        CombInlet.Visibility = Visibility.Hidden
        DropCurb.Visibility = Visibility.Hidden
        DropGrate.Visibility = Visibility.Hidden
        Generic.Visibility = Visibility.Hidden
        HeadwallProj.Visibility = Visibility.Hidden
        HeadwallSqr.Visibility = Visibility.Hidden
        HeadwallMit.Visibility = Visibility.Hidden
        HeadwallBvd.Visibility = Visibility.Hidden
        HeadwallWeir.Visibility = Visibility.Hidden
        None.Visibility = Visibility.Hidden
        GutterSection.Visibility = Visibility.Hidden
        GutterSecInclined.Visibility = Visibility.Hidden
        DropCurbSec.Visibility = Visibility.Hidden
        DropGrateSec.Visibility = Visibility.Hidden
        ChannelInlet.Visibility = Visibility.Hidden

        If LineNo = 0 Then
            Exit Sub
        End If

        ' The current line's inlet type picks the drawing set, and row picks within it: row 0
        ' shows the inlet itself and other rows show its gutter or section. For example, type 1
        ' with row 3 and DCurbOpening "Inclined" shows GutterSecInclined.
        Select Case Inltype(LineNo)
            Case 0 ' Manhole
                Manhole.Visibility = Visibility.Visible
            Case 1 ' Curb Opening
                If row = 0 Then
                    CurbInlet.Visibility = Visibility.Visible
                Else
                    ' DCurbOpening is not indexed by line, so the choice between the inclined and
                    ' the plain gutter drawing is the same for every curb-opening line.
                    If DCurbOpening = "Inclined" Then
                        GutterSecInclined.Visibility = Visibility.Visible
                    Else
                        GutterSection.Visibility = Visibility.Visible
                    End If
                End If
            Case 2 ' Grated Inlet
                If row = 0 Then
                    GrateInlet.Visibility = Visibility.Visible
                Else
                    GutterSection.Visibility = Visibility.Visible
                End If
            Case 3 ' Combination Inlet
                If row = 0 Then
                    CombInlet.Visibility = Visibility.Visible
                Else
                    GutterSection.Visibility = Visibility.Visible
                End If
            Case 4 ' Drop Curb Opening
                If row = 0 Then
                    DropCurb.Visibility = Visibility.Visible
                Else
                    DropCurbSec.Visibility = Visibility.Visible
                End If
            Case 5 ' Drop Grate Inlet
                If row = 0 Then
                    DropGrate.Visibility = Visibility.Visible
                Else
                    DropGrateSec.Visibility = Visibility.Visible
                End If
            Case 6 ' Generic/Linear Bar Opening
                Generic.Visibility = Visibility.Visible
            Case 7 ' Headwall
                ' For headwalls, rows below 22 show the entrance-edge drawing chosen by InlEdge (0
                ' to 3), and row 22 and above show the weir drawing. An InlEdge outside 0 to 3
                ' leaves nothing visible.
                If row < 22 Then
                    Select Case InlEdge(LineNo)
                        Case 0
                            HeadwallProj.Visibility = Visibility.Visible
                        Case 1
                            HeadwallSqr.Visibility = Visibility.Visible
                        Case 2
                            HeadwallMit.Visibility = Visibility.Visible
                        Case 3
                            HeadwallBvd.Visibility = Visibility.Visible
                    End Select
                Else
                    HeadwallWeir.Visibility = Visibility.Visible
                End If
            Case 8 ' No Inlet Selected
                ' With no inlet selected, a channel line (LType 3) gets the channel-inlet drawing
                ' instead of the generic "none" picture.
                If LType(LineNo) = 3 Then
                    ChannelInlet.Visibility = Visibility.Visible
                Else
                    None.Visibility = Visibility.Visible
                End If
        End Select

    End Sub


    ' Set Line Help Image
    Private Sub SetLineHelpImage(ByVal row As Integer)

        ' Uses the same hide-all-then-show-one pattern as SetInletHelpImage, here for the lines
        ' grid.
        CircularSection.Visibility = Visibility.Hidden
        RectSection.Visibility = Visibility.Hidden
        EllipSection.Visibility = Visibility.Hidden
        ChannelSection.Visibility = Visibility.Hidden
        ArchSection.Visibility = Visibility.Hidden
        TwCirSection.Visibility = Visibility.Hidden
        TwEllSection.Visibility = Visibility.Hidden
        TwRectSection.Visibility = Visibility.Hidden
        TwChSection.Visibility = Visibility.Hidden
        TwArchSection.Visibility = Visibility.Hidden
        BenchDep.Visibility = Visibility.Hidden
        BenchFlat.Visibility = Visibility.Hidden
        BenchHalf.Visibility = Visibility.Hidden
        BenchFull.Visibility = Visibility.Hidden
        BenchImp.Visibility = Visibility.Hidden
        OpenPipe.Visibility = Visibility.Hidden
        MHole.Visibility = Visibility.Hidden
        JunctBox.Visibility = Visibility.Hidden
        EndWall.Visibility = Visibility.Hidden
        SendOutflow.Visibility = Visibility.Hidden
        SendOutflowCh.Visibility = Visibility.Hidden
        Riprap.Visibility = Visibility.Hidden
        SurfaceElev.Visibility = Visibility.Hidden
        Alignment.Visibility = Visibility.Hidden

        If LineNo = 0 Then
            Exit Sub
        End If

        ' Grid rows map to groups: 2 to 8 alignment, 10 to 17 section shape, 19 to 20 surface
        ' elevations, 21 benching, 23 tailwater, 24 send outflow, 25 outfall. Rows 0, 1, 9, 18, 22
        ' and anything above 25 show no image.
        Select Case row
            Case 2 To 8 ' Alignment
                Alignment.Visibility = Visibility.Visible
            Case 10 To 17 ' Line section
                Select Case LType(LineNo)
                    Case 0
                        CircularSection.Visibility = Visibility.Visible
                    Case 1
                        RectSection.Visibility = Visibility.Visible
                    Case 2
                        EllipSection.Visibility = Visibility.Visible
                    Case 3
                        ChannelSection.Visibility = Visibility.Visible
                    Case 4
                        ArchSection.Visibility = Visibility.Visible
                End Select
            Case 19 To 20 ' Surface elevations
                ' Channel lines (LType 3) get no surface-elevation drawing.
                If Not LType(LineNo) = 3 Then
                    SurfaceElev.Visibility = Visibility.Visible
                End If
            Case 21 ' Benching
                ' Benching is matched by exact text, so any other spelling or an empty value shows
                ' nothing.
                Select Case Benching(LineNo)
                    Case "Depressed"
                        BenchDep.Visibility = Visibility.Visible
                    Case "Flat"
                        BenchFlat.Visibility = Visibility.Visible
                    Case "Half Benched"
                        BenchHalf.Visibility = Visibility.Visible
                    Case "Full Benched"
                        BenchFull.Visibility = Visibility.Visible
                    Case "Improved"
                        BenchImp.Visibility = Visibility.Visible
                End Select
            Case 23 ' Tailwater
                Select Case LType(LineNo)
                    Case 0
                        TwCirSection.Visibility = Visibility.Visible
                    Case 1
                        TwRectSection.Visibility = Visibility.Visible
                    Case 2
                        TwEllSection.Visibility = Visibility.Visible
                    Case 3
                        TwChSection.Visibility = Visibility.Visible
                    Case 4
                        TwArchSection.Visibility = Visibility.Visible
                End Select
            Case 24 ' Send outflow
                ' The send-outflow drawing appears only for lines numbered above 1, and channel
                ' lines get the channel variant.
                If LineNo > 1 Then
                    If LType(LineNo) = 3 Then
                        SendOutflowCh.Visibility = Visibility.Visible
                    Else
                        SendOutflow.Visibility = Visibility.Visible
                    End If
                End If
            Case 25 ' Outfall
                Select Case OutFallType(LineNo)
                    Case 0
                        OpenPipe.Visibility = Visibility.Visible
                    Case 1
                        EndWall.Visibility = Visibility.Visible
                    Case 2
                        MHole.Visibility = Visibility.Visible
                    Case 3
                        JunctBox.Visibility = Visibility.Visible
                    Case 4
                        Riprap.Visibility = Visibility.Visible
                End Select
        End Select

    End Sub


    ' Handles InletEdge selection from grid
    Private Sub InlEdgecmb_DropDownClosed(sender As Object, e As EventArgs) Handles InlEdgecmb.DropDownClosed

        ' StillGridEditing makes the undo snapshot and button setup happen once per editing
        ' session rather than once per combobox change. The current tool tips are stored at
        ' urIndex alongside that snapshot.
        If StillGridEditing = False Then
            SaveUndo()
            ButRedo.IsEnabled = False
            ButUndo.IsEnabled = True
            ButUndo.ToolTip = "Undo Line Edit"
            ButRedo.ToolTip = "Redo Line Edit"
            undoToolTip(urIndex) = ButUndo.ToolTip
            redoToolTip(urIndex) = ButRedo.ToolTip
            StillGridEditing = True
        End If

        ' Check if InletEdge changed
        ResultsAreCurrent = False
        ' Applies the chosen edge to every line in the selection set; zero entries are empty slots
        ' and are skipped.
        For CursorX = 1 To MaxSelections
            If SelSet(CursorX) > 0 Then
                InlEdge(SelSet(CursorX)) = InlEdgecmb.SelectedIndex
            End If
        Next CursorX

        ' When SelSet(2) is 0, at most one line is selected, so the current line is set explicitly
        ' as well. This still works when SelSet(1) is also empty.
        If SelSet(2) = 0 Then InlEdge(LineNo) = InlEdgecmb.SelectedIndex


        ' Update active tab
        If PlanTab.IsSelected Then
            ' GridEditing is held True only while RefreshPlan runs. Each tab check is a separate
            ' If, so every selected tab's branch runs.
            GridEditing = True
            RefreshPlan()
            GridEditing = False
        End If

        If SurfaceTab.IsSelected Then
            IsEditingSurface = False
            DrawSurface()
        End If

        If ProfileTab.IsSelected Then
            IsEditingProfile = False
            ' YTicks is zeroed before every DrawProfile call in this file, here and in the outfall
            ' and saved-profile handlers.
            YTicks = 0
            DrawProfile()
        End If

        If ResultsTab.IsSelected Then
            UpdateResultsGrids()
        End If

        ' Row 0 redisplays the inlet drawing. For a headwall (type 7), this now shows the edge
        ' drawing that matches the new InlEdge value.
        SetInletHelpImage(0)

    End Sub

#End Region

#Region "Line Input: Outfalls"


    ' This displays help image for each Outfall option
    Private Sub Outfallcmb_DropDownOpened(sender As Object, e As EventArgs) Handles Outfallcmb.DropDownOpened

        ' Row 25 is the outfall case in SetLineHelpImage, so the picture appears while the user is
        ' choosing.
        SetLineHelpImage(25)

    End Sub


    ' This handles the change in Outfall from combobox selection
    Private Sub Outfallcmb_DropDownClosed(sender As Object, e As EventArgs) Handles Outfallcmb.DropDownClosed

        ' Picking the same index again changes nothing but the help image. Unlike the inlet edge
        ' handler, only the current line is updated, not the whole selection set.
        If Not Outfallcmb.SelectedIndex = OutFallType(LineNo) Then
            ' indicates change from previous outfall
            If Outfallcmb.SelectedIndex = 4 Or OutFallType(LineNo) = 4 Then
                ResultsAreCurrent = False
            End If

            OutFallType(LineNo) = Outfallcmb.SelectedIndex
            UpdateLinesInputGrid()

            ' The ElseIf chain refreshes only the first selected tab in this order, unlike the
            ' separate If blocks in the inlet edge handler.
            If PlanTab.IsSelected Then
                GridEditing = True
                RefreshPlan()
                GridEditing = False
            ElseIf SurfaceTab.IsSelected Then
                IsEditingSurface = False
                DrawSurface()
            ElseIf ProfileTab.IsSelected Then
                IsEditingProfile = False
                YTicks = 0
                DrawProfile()
            ElseIf ResultsTab.IsSelected Then
                UpdateResultsGrids()
            End If
        End If

        ' Shown again after the change so the image matches the updated OutFallType.
        SetLineHelpImage(25)

    End Sub


    ''' <summary>
    ''' Saves the chart under the "Profile" name through SaveChart.
    ''' </summary>
    Private Sub MenuProfImage_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MenuProfImage.Click

        SaveChart("Profile")

    End Sub


    Private Sub MenuProfDXF_Click(sender As Object, e As RoutedEventArgs) Handles MenuProfDXF.Click

        DXFProfOutDialog()

    End Sub


    Private Sub SetupProfilesList()

        ' Resets the list to just the header at index 0. Saved profiles then occupy indices 1 and
        ' up, and the same numbers index ProfName and SelSetSaved.
        SavedProfList.Items.Clear()
        SavedProfList.Padding = New Thickness(5, 2, 5, 2)
        SavedProfList.Items.Add("Saved Profiles")
        SavedProfList.SelectedIndex = 0

    End Sub

    Private Sub BtnProfSave_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnProfSave.Click

        ' With no lines there is no selection to save.
        If NLines = 0 Then Exit Sub
        Dim m As Integer

        ' Check if Profile already saved
        If SavedProfList.SelectedIndex = 0 Then ' Profile not saved, add profile name to list 
            ' Because the header is at index 0, Items.Count is the next free slot. For example,
            ' the header plus two profiles gives Count 3, so the new profile goes in slot 3. Once
            ' Count exceeds MaxSavedProfiles, the last entry is dropped and its slot is reused, so
            ' the newest profile replaces it.
            m = SavedProfList.Items.Count
            If m > MaxSavedProfiles Then ' Remove last saved profile from the list
                SavedProfList.Items.RemoveAt(m - 1)
                m = m - 1
            End If

            ' add lines to ProfName
            ProfName(m) = "Line " & SelSet(1).ToString & " to "

            ' Find last line in selection set - has to be greater than zero
            Dim LastX As String
            LastX = SelSet(1).ToString
            For CursorX = 2 To MaxSelections
                If SelSet(CursorX) > 0 Then LastX = SelSet(CursorX).ToString
            Next CursorX

            ' set profname
            ProfName(m) = ProfName(m) & LastX

            'Add this new profile to the list
            SavedProfList.Items.Add(ProfName(m))
            ' Selecting the new entry makes SelectedIndex nonzero, so a second Save reports
            ' "already saved" until the list returns to index 0, as SetupProfilesList and
            ' RemoveSavedProfile do.
            SavedProfList.SelectedIndex = m

            ' Save Selection set
            For CursorX = 1 To MaxSelections
                ' SelSetSaved is indexed by (selection position, profile slot). All MaxSelections
                ' positions are copied, zeros included, so a shorter set fully overwrites whatever
                ' the slot held before.
                SelSetSaved(CursorX, m) = SelSet(CursorX)
            Next CursorX

            Msg = "Profile " & Chr(34) & ProfName(m) & Chr(34) & " has been saved."
            System.Windows.MessageBox.Show(Msg, "Profile Saved", MessageBoxButton.OK, MessageBoxImage.None)

        Else
            Msg = "This profile has already been saved."
            System.Windows.MessageBox.Show(Msg, "Save This Profile", MessageBoxButton.OK, MessageBoxImage.Information)
        End If

    End Sub

    Private Sub SavedProfList_DropDownClosed(ByVal sender As Object, ByVal e As EventArgs) Handles SavedProfList.DropDownClosed
        Dim iProf As Integer

        ' Index 0 is the header and is ignored. A valid index copies the saved set back into
        ' SelSet, and LineNo ends up as the last nonzero entry, which is the end line of the
        ' profile.
        iProf = SavedProfList.SelectedIndex

        ' get the saved profile
        If iProf > 0 And iProf <= MaxSavedProfiles Then

            'Redraw profile
            For CursorX = 1 To MaxSelections
                SelSet(CursorX) = SelSetSaved(CursorX, iProf)
                If SelSet(CursorX) > 0 Then LineNo = SelSet(CursorX)
            Next CursorX


            'DrawProfile - reset some stuff
            IsEditingProfile = False
            ' Profile leader-editing flags are cleared and tick counts and user scale values are
            ' zeroed before DrawProfile, so the restored profile is not drawn with the previous
            ' view's settings.
            LeaderLabEdited = False
            ImMovingProfLdr = False
            YTicks = 0
            XTicks = 0
            UserScx = 0
            UserScy = 0
            DrawProfile()

            ' Update Lines Input Grid
            DragSelector = True
            CanvasSelectorMU(False)
            UpdateLinesInputGrid()
            DragSelector = False

            ' Redraw surface view
            DrawSurface()

            ' Update Line No. on Status Bar
            StatusBarNoLines.Text = "Line No. = " & Format(LineNo, "##0")

            ' Focus on save button
            BtnProfSave.Focus()

        End If
    End Sub

    Private Sub BtnProfRemove_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnProfRemove.Click

        Dim iProf As Integer

        iProf = SavedProfList.SelectedIndex
        ' Removal needs a real profile selected, not the header.
        If iProf > 0 Then
            ' Remove currently Selected Profile from Saved Profiles and adjust array
            Msg = "Remove " & Chr(34) & SavedProfList.SelectedItem & Chr(34) & _
                " from the saved list?"
            ' Only an explicit No cancels; the result is compared late-bound because Option Strict
            ' is off.
            Dim result As Object
            result = MessageBox.Show(Msg, "Remove Profile", MessageBoxButton.YesNo, MessageBoxImage.Question)
            'Process message box results
            If result = MessageBoxResult.No Then Exit Sub ' Do nothing, user changed their mind

            'Remove profile
            RemoveSavedProfile(iProf)

            ' Focus on remove button
            BtnProfRemove.Focus()

        Else
            Msg = "Please choose a Profile"
            Dim result As Object
            result = MessageBox.Show(Msg, "Remove Profile", MessageBoxButton.OK, MessageBoxImage.Error)

        End If

    End Sub

    ''' <summary>
    ''' Later slots are shifted down one place so list positions and array slots stay aligned. For
    ''' example, removing slot 2 copies 3 into 2, 4 into 3, and so on up to MaxSavedProfiles, then
    ''' clears the last slot. The clearing of slot iProf is overwritten by the shift unless iProf is
    ''' MaxSavedProfiles.
    ''' </summary>
    Sub RemoveSavedProfile(ByVal iProf As Integer)

        ' Remove profile from combobox saved profiles list
        SavedProfList.Items.RemoveAt(iProf)

        ' Remove Profile from Profile Array
        ProfName(iProf) = ""
        For CursorX = 1 To MaxSelections
            SelSetSaved(CursorX, iProf) = 0
        Next CursorX
        For CursorX = iProf To MaxSavedProfiles - 1
            ProfName(CursorX) = ProfName(CursorX + 1)
            ' The shift and final clear cover position 0 through MaxSelections, while saving
            ' writes positions 1 through MaxSelections.
            For ColumnIndex = 0 To MaxSelections
                SelSetSaved(ColumnIndex, CursorX) = SelSetSaved(ColumnIndex, CursorX + 1)
            Next ColumnIndex
        Next CursorX

        ProfName(MaxSavedProfiles) = ""
        For ColumnIndex = 0 To MaxSelections
            SelSetSaved(ColumnIndex, MaxSavedProfiles) = 0
        Next ColumnIndex

        ' Returning to the header lets BtnProfSave treat the current selection as unsaved again.
        SavedProfList.SelectedIndex = 0

    End Sub

#End Region

#Region "Background Map"


    ' Converts the current canvas drawing into a background map image
    Private Sub MenuConvertToBackgrnd_Click(sender As Object, e As RoutedEventArgs) Handles MenuConvertToBackgrnd.Click
        Dim bmp As RenderTargetBitmap
        Dim backBrush As ImageBrush
        Dim oldxMax, oldxMin, oldyMax, oldyMin As Double

        ' Confirmation is asked only when the project has lines; with LastLineNo 0 the conversion
        ' goes ahead directly.
        If LastLineNo > 0 Then
            Msg = "This will start a new project."
            Msg &= vbCr & vbCr & "Would you like to continue?"
            Dim result As Object
            result = System.Windows.MessageBox.Show(Msg, "Convert Canvas to a Background Image", MessageBoxButton.YesNo)
            'Process message box results
            Select Case result
                Case MessageBoxResult.No
                    Exit Sub ' Do nothing, user changed their mind
            End Select
        End If

        ' The bitmap matches the canvas's rendered size at 96 DPI, so one pixel covers one
        ' device-independent unit; CInt rounds fractional sizes. Pbgra32 is premultiplied BGRA,
        ' which is the format RenderTargetBitmap requires.
        bmp = New RenderTargetBitmap(CInt(Canvas1.ActualWidth), CInt(Canvas1.ActualHeight), 96, 96, PixelFormats.Pbgra32)
        backBrush = New ImageBrush

        ' If rendering fails, the exception text is shown and the method exits before NewProject,
        ' so the current project is left as it was.
        Try
            bmp.Render(Canvas1)
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.ToString, "Converting Background Image", MessageBoxButton.OK)
            Exit Sub
        End Try

        backBrush.ImageSource = bmp
        ' Uniform stretch keeps the image's aspect ratio, and the left and bottom alignment pin it
        ' to the canvas's lower-left corner.
        backBrush.Stretch = Stretch.Uniform
        backBrush.AlignmentX = AlignmentX.Left
        backBrush.AlignmentY = AlignmentY.Bottom

        ' Keep current drawing extents for the map
        oldxMax = xMax
        oldxMin = xMin
        oldyMax = yMax
        oldyMin = yMin

        NewProject()

        ' Background settings are applied after NewProject. An image map is turned on and the DXF
        ' background off, then DrawingExtents runs with the map in place.
        BackMapBrush = backBrush
        BackMapOn = True
        DXFBackOn = False
        MapxMax = oldxMax
        MapxMin = oldxMin
        MapyMax = oldyMax
        MapyMin = oldyMin
        Canvas1.Background = BackMapBrush
        DrawingExtents()

        Msg = "Conversion Successful!"
        System.Windows.MessageBox.Show(Msg, "Convert Background Map to image")

    End Sub

#End Region

#Region "Surface View"


    Private Sub BtnSurfPlan_Click(sender As Object, e As RoutedEventArgs) Handles BtnSurfPlan.Click
        ' The three buttons act as a radio group: each clears the other two and checks itself. The
        ' IsLoaded guard skips all of this until the window has finished loading.
        If Me.IsLoaded Then
            BtnSurfSection.IsChecked = False
            BtnSurfApron.IsChecked = False
            BtnSurfPlan.IsChecked = True
            IsEditingSurface = False
            DrawSurface()
        End If
    End Sub

    Private Sub BtnSurfSection_Click(sender As Object, e As RoutedEventArgs) Handles BtnSurfSection.Click
        If Me.IsLoaded Then
            BtnSurfPlan.IsChecked = False
            BtnSurfApron.IsChecked = False
            BtnSurfSection.IsChecked = True
            IsEditingSurface = False
            DrawSurface()
        End If
    End Sub

    Private Sub BtnSurfApron_Click(sender As Object, e As RoutedEventArgs) Handles BtnSurfApron.Click
        If Me.IsLoaded Then
            BtnSurfPlan.IsChecked = False
            BtnSurfSection.IsChecked = False
            BtnSurfApron.IsChecked = True
            IsEditingSurface = False
            DrawSurface()
        End If
    End Sub

#End Region

#Region "Proposed and Existing TIN Surfaces"


    Private Sub ButSurface_Click(sender As Object, e As RoutedEventArgs) Handles ButSurface.Click
        ' Menu headers are set just before the menu opens, so each item reads "Clear" when its
        ' surface is loaded and "Import" otherwise. The menu click handlers test the same
        ' SurfaceON and SurfaceONEx flags.
        If SurfaceON Then
            MenuTINProp.Header = "Clear Proposed TIN Surface"
        Else
            MenuTINProp.Header = "Import Proposed TIN Surface"
        End If

        If SurfaceONEx Then
            MenuTINExist.Header = "Clear Existing TIN Surface"
        Else
            MenuTINExist.Header = "Import Existing TIN Surface"
        End If

        ' Opens the button's context menu on an ordinary click instead of only a right-click.
        ButSurface.ContextMenu.IsOpen = True
    End Sub

    Public Sub ClearTINSurface()
        ' ReDim to (0) discards the surface data and leaves one-element arrays. Extents are
        ' zeroed, the visibility box is reset to checked for the next import, and the surface
        ' options, Z text and name are collapsed.
        ReDim TINary3d(0)
        ReDim TINOrder(0)
        ReDim GroundStations(0)
        ReDim GroundElevations(0)
        xMax3d = 0
        xMin3d = 0
        yMax3d = 0
        yMin3d = 0
        SurfaceON = False
        TINVisibility.IsChecked = True
        TINSurfaceOptions.Visibility = Visibility.Collapsed
        ZText.Visibility = Visibility.Collapsed
        TINSurfaceName.Visibility = Visibility.Collapsed
        TINSurfaceName.Text = ""
        TINSurfaceFilename = ""
        TINSurfaceFilePath = ""
    End Sub

    ''' <summary>
    ''' Mirrors ClearTINSurface for the existing surface, using only the Ex variables and controls.
    ''' </summary>
    Public Sub ClearTINSurfaceEx()
        ReDim TINary3dEx(0)
        ReDim TINOrderEx(0)
        ReDim GroundStationsEx(0)
        ReDim GroundElevationsEx(0)
        xMax3dEx = 0
        xMin3dEx = 0
        yMax3dEx = 0
        yMin3dEx = 0
        SurfaceONEx = False
        TINVisibilityEx.IsChecked = True
        TINSurfaceOptionsEx.Visibility = Visibility.Collapsed
        ZTextEx.Visibility = Visibility.Collapsed
        TINSurfaceNameEx.Visibility = Visibility.Collapsed
        TINSurfaceNameEx.Text = ""
        TINSurfaceFilenameEx = ""
        TINSurfaceFilePathEx = ""
    End Sub

    ' Update ground profile points for all lines from the proposed surface
    Public Sub UpdateTINGround()
        ' Lines are numbered 1 to LastLineNo, so the loop does nothing when there are no lines.
        Dim n As Integer
        For n = 1 To LastLineNo
            GetGroundProfPts(n)
        Next n
    End Sub

    ' Update ground profile points for all lines from the existing surface
    Public Sub UpdateTINGroundEx()
        Dim n As Integer
        For n = 1 To LastLineNo
            GetGroundProfPtsEx(n)
        Next n
    End Sub

    Private Sub MenuTINProp_Click(sender As Object, e As RoutedEventArgs) Handles MenuTINProp.Click
        ' A loaded surface is cleared after a Yes; otherwise the click starts an import.
        If SurfaceON Then
            Msg = "Remove Proposed TIN surface?"
            Dim result As Object
            result = MessageBox.Show(Msg, "Clear Proposed TIN Surface", MessageBoxButton.YesNo)
            'Process message box results
            Select Case result
                Case MessageBoxResult.No
                    Exit Sub ' Do nothing, user changed their mind
            End Select
            ClearTINSurface()

            ' Extents are recomputed from what remains: the background map first, then the other
            ' TIN surface, and otherwise the drawing itself.
            If BackMapOn Then DrawingExtentsBackground() _
            Else If SurfaceONEx Then DrawingExtentsTIN() _
            Else DrawingExtents()
            RefreshPlan()
        Else
            ' TINCancel is reset before the dialog. If it is True when the dialog returns, it is
            ' cleared and nothing else happens; otherwise every line's ground points are
            ' recomputed.
            TINCancel = False
            OpenTINPropDialog()
            If TINCancel Then
                TINCancel = False
            Else
                UpdateTINGround()
            End If
        End If

    End Sub

    Private Sub MenuTINExist_Click(sender As Object, e As RoutedEventArgs) Handles MenuTINExist.Click
        ' Same clear-or-import logic as MenuTINProp_Click, using the existing-surface flag, dialog
        ' and ground update.
        If SurfaceONEx Then

            Msg = "Remove Existing TIN surface?"
            Dim result As Object
            result = MessageBox.Show(Msg, "Clear Existing TIN Surface", MessageBoxButton.YesNo)
            'Process message box results
            Select Case result
                Case MessageBoxResult.No
                    Exit Sub ' Do nothing, user changed their mind
            End Select
            ClearTINSurfaceEx()

            If BackMapOn Then DrawingExtentsBackground() _
            Else If SurfaceON Then DrawingExtentsTIN() _
            Else DrawingExtents()
            RefreshPlan()
        Else
            TINCancelEx = False
            OpenTINExistDialog()
            If TINCancelEx Then
                TINCancelEx = False
            Else
                UpdateTINGroundEx()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only the plan is redrawn; the surface data is left as it is.
    ''' </summary>
    Private Sub TINVisibility_Click(sender As Object, e As RoutedEventArgs) Handles TINVisibility.Click
        RefreshPlan()
    End Sub

    Private Sub TINVisibilityEx_Click(sender As Object, e As RoutedEventArgs) Handles TINVisibilityEx.Click
        RefreshPlan()
    End Sub

    Private Sub TINColorPcmb_DropDownClosed(sender As Object, e As EventArgs) Handles TINColorPcmb.DropDownClosed
        ' The brush is stored before RefreshPlan so the redraw uses the new colour.
        TINColorP = GetTINColorP()
        RefreshPlan()
    End Sub

    Private Sub TINColorExcmb_DropDownClosed(sender As Object, e As EventArgs) Handles TINColorExcmb.DropDownClosed
        TINColorEx = GetTINColorEx()
        RefreshPlan()
    End Sub

    ' Proposed surface color from combobox selection
    Public Function GetTINColorP() As SolidColorBrush
        ' Indexes 0 to 6 map to the same seven brushes in both colour functions. Any other index,
        ' such as -1 when nothing is selected, falls back to DimGray here.
        Select Case TINColorPcmb.SelectedIndex
            Case 0
                Return Brushes.Black
            Case 1
                Return Brushes.DimGray
            Case 2
                Return Brushes.LightSlateGray
            Case 3
                Return Brushes.Green
            Case 4
                Return Brushes.DodgerBlue
            Case 5
                Return Brushes.DarkOrange
            Case 6
                Return Brushes.SaddleBrown
            Case Else
                Return Brushes.DimGray
        End Select
    End Function

    ' Existing surface color from combobox selection
    Public Function GetTINColorEx() As SolidColorBrush
        ' The fallback here is LightSlateGray, so with no selection the existing surface is drawn
        ' in a different colour from the proposed one.
        Select Case TINColorExcmb.SelectedIndex
            Case 0
                Return Brushes.Black
            Case 1
                Return Brushes.DimGray
            Case 2
                Return Brushes.LightSlateGray
            Case 3
                Return Brushes.Green
            Case 4
                Return Brushes.DodgerBlue
            Case 5
                Return Brushes.DarkOrange
            Case 6
                Return Brushes.SaddleBrown
            Case Else
                Return Brushes.LightSlateGray
        End Select
    End Function

#End Region

#Region "Control Points"


    Private Sub MenuAddControlPt_Click(sender As Object, e As RoutedEventArgs) Handles MenuAddControlPt.Click
        ' ControlPtIndex records which of the two menu items started placement: 1 here and 2 in
        ' the second handler. ImAddingControlPt is set, and the canvas tool tip asks for a click
        ' at the location.
        ControlPtIndex = 1
        ImAddingControlPt = True
        Canvas1.ToolTip = "Click on Control Point Location"
    End Sub

    Private Sub MenuAddControlPt2_Click(sender As Object, e As RoutedEventArgs) Handles MenuAddControlPt2.Click
        ControlPtIndex = 2
        ImAddingControlPt = True
        Canvas1.ToolTip = "Click on Control Point Location"
    End Sub

#End Region

End Class
