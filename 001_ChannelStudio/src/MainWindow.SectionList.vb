' Drives the main window's section list and the editing commands around it. These cover tab
' switches, list selection, clearing, copying and pasting a section, adding and inserting
' sections, stepping between sections, and entering or clearing flows. Each section's data sits in
' parallel arrays indexed by a 1-based section number, where SecNo is the current section and
' TotSec is the count. So each operation reads or writes one index across many arrays. After an
' edit, handlers mark results stale and the project unsaved, then rebuild the input grid and
' redraw. Copy and paste share CopySecNo: copy records a source index, and paste consumes it and
' resets it to 0.
Imports System.Windows.Ink
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO.TextReader
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports C1.C1Excel


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Hides the plan-view option groups, sizes the 3D canvas to the scroll viewer's current size,
    ''' and makes sure a section is current before drawing.
    ''' </summary>
    Private Sub Tab3D_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles Tab3D.MouseUp
        PlanViewOptions.Visibility = Visibility.Collapsed
        GroupFont.Visibility = Visibility.Collapsed
        StaIncGroup.Visibility = Visibility.Collapsed
        ChannelWidth.Visibility = Visibility.Collapsed
        TINSurfaceOptions.Visibility = Visibility.Collapsed
        ZText.Visibility = Visibility.Collapsed
        Canvas3D.Height = ScrollViewer3D.ActualHeight
        Canvas3D.Width = ScrollViewer3D.ActualWidth
        ' Both statements after Then belong to the single-line If, so the grid is rebuilt only
        ' when no section was current, and the plot below then sees section 1 instead of 0.
        If SecNo = 0 Then SecNo = 1 : SetupSectionInputGrid()
        PlotChannel3D()
    End Sub
    ''' <summary>
    ''' Hides the same option groups as the 3D tab, refreshes the results grids and blanks the X/Y
    ''' coordinate readouts.
    ''' </summary>
    Private Sub TabResults_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles TabResults.MouseUp
        PlanViewOptions.Visibility = Visibility.Collapsed
        GroupFont.Visibility = Visibility.Collapsed
        StaIncGroup.Visibility = Visibility.Collapsed
        ChannelWidth.Visibility = Visibility.Collapsed
        TINSurfaceOptions.Visibility = Visibility.Collapsed
        ZText.Visibility = Visibility.Collapsed
        If SecNo = 0 Then SecNo = 1 : SetupSectionInputGrid()
        UpdateResultsGrids()
        XText.Text = ""
        YText.Text = ""
    End Sub
    ''' <summary>
    ''' Interpolation is offered only for a "Channel" section that is neither first nor last, with
    ''' at least three sections; with TotSec = 5, only SecNo 2, 3 and 4 qualify.
    ''' </summary>
    Private Sub SecList_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs) Handles SecList.ContextMenuOpening
        If TotSec > 2 And SecNo > 1 And SecNo < TotSec Then
            If SectionType(SecNo) = "Channel" Then
                MenuInterpolateSec.IsEnabled = True
            Else
                MenuInterpolateSec.IsEnabled = False
            End If
        Else
            MenuInterpolateSec.IsEnabled = False
        End If
    End Sub
    Private Sub SecList_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles SecList.SelectionChanged
        If Not Me.IsLoaded Then Exit Sub
        ' Skips events raised while the window loads, with nothing selected, with no sections, or
        ' with an index past the last section.
        If SecList.SelectedIndex < 0 Or TotSec = 0 Or SecList.SelectedIndex + 1 > TotSec Then Exit Sub
        Dim S As String = SecList.SelectedItem.ToString
        ' Clears indexes 0 through MaxSelections so entries from a larger earlier selection do not
        ' survive.
        Array.Clear(SecSelections, 0, MaxSelections + 1)
        X = 0
        ' Each item's first three characters go through Val as a section number, so list text must
        ' begin with the number; "12 Channel" gives 12. Entries start at index 1 and stop at
        ' MaxSelections or TotSec.
        For Each S In SecList.SelectedItems
            X += 1
            SecSelections(X) = Val(Strings.Left(S, 3))
            If X = MaxSelections Or X = TotSec Then Exit For
        Next
        ' The current section comes from the 0-based SelectedIndex, not from the parsed text.
        SecNo = SecList.SelectedIndex + 1
        UpdateFlowInputGrid()
        PlotChSec()
        RefreshPlan()
    End Sub
    ''' <summary>
    ''' Resets every per-section field at SecNo to zero, empty or False. The contraction and
    ''' expansion coefficients go back to their defaults. SectionType is left alone, so the section
    ''' keeps its kind.
    ''' </summary>
    Sub ClearChannel()
        SecId(SecNo) = ""
        ResultsAreCurrent = False
        ChType(SecNo) = 0
        CLSta(SecNo) = 0
        ChBWidth(SecNo) = 0
        SideSlopeL(SecNo) = 0
        SideSlopeR(SecNo) = 0
        ChDepth(SecNo) = 0
        NvCh(SecNo) = 0
        NvLOB(SecNo) = 0
        NvROB(SecNo) = 0
        RlCh(SecNo) = 0
        RlLOB(SecNo) = 0
        RlROB(SecNo) = 0
        BStaL(SecNo) = 0
        BStaR(SecNo) = 0
        CContr(SecNo) = DefCContr
        CExp(SecNo) = DefCExp
        ' Index 0 and 1 are the two stored values for each side's ineffective area.
        StaInEffL(0, SecNo) = 0
        StaInEffL(1, SecNo) = 0
        StaInEffR(0, SecNo) = 0
        StaInEffR(1, SecNo) = 0
        InEffLB(SecNo) = False
        InEffRB(SecNo) = False
        ' Clears every station/elevation pair, slots 0 through MaxSecPts.
        For X = 0 To MaxSecPts
            StaEl(X, 0, SecNo) = 0
            StaEl(X, 1, SecNo) = 0
        Next
        ChInvEl(SecNo) = 0
        BrWid(SecNo) = 0
        HCrdEl(SecNo) = 0
        LCrdEl(SecNo) = 0
        StaAbL(SecNo) = 0
        StaAbR(SecNo) = 0
        AbutSl(SecNo) = 0
        ' Pier slots start at 1; both values of each slot are zeroed.
        For X = 1 To MaxPiers
            PierStaWid(X, 0, SecNo) = 0
            PierStaWid(X, 1, SecNo) = 0
        Next
        ScourD50(SecNo) = 0
        ScourAbutShp(SecNo) = 0
        ScourPierShp(SecNo) = 0
        InvD(SecNo) = 0
        InvU(SecNo) = 0
        PRise(SecNo) = 0
        PSpan(SecNo) = 0
        CuShape(SecNo) = 0
        Nb(SecNo) = 0
        CulvMat(SecNo) = 0
        InlEdge(SecNo) = 0
        CLStaCulv(SecNo) = 0
        ' A culvert section gets NvCh from My.Settings.nvConc instead of staying at 0.
        If SectionType(SecNo) = "Culvert" Then NvCh(SecNo) = My.Settings.nvConc
        INeedSaved = True
        SetupSectionInputGrid()
        PlotChSec()
    End Sub
    Private Sub MenuSecList_Opened(sender As Object, e As RoutedEventArgs) Handles MenuSecList.Opened
        ' The first section has no predecessor to copy from.
        If SecNo = 1 Then MenuCopyPrevSecList.IsEnabled = False Else MenuCopyPrevSecList.IsEnabled = True
    End Sub
    Private Sub MenuClearSecList_Click(sender As Object, e As RoutedEventArgs) Handles MenuClearSecList.Click
        ClearChannel()
    End Sub
    ''' <summary>
    ''' Reuses PasteSection by pointing CopySecNo at the previous section, then sets it back to 0,
    ''' which also discards any pending copy.
    ''' </summary>
    Private Sub MenuCopyPrevSecList_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyPrevSecList.Click
        If Me.IsLoaded And SecNo > 1 Then
            CopySecNo = SecNo - 1
            PasteSection()
            ResultsAreCurrent = False
            SetupSectionInputGrid()
            PlotChSec()
            MenuPasteSecList.IsEnabled = False
            CopySecNo = 0
            INeedSaved = True
        End If
    End Sub
    ''' <summary>
    ''' Only records the source index; nothing is copied until paste, so paste takes the source's
    ''' values as they are at paste time.
    ''' </summary>
    Private Sub MenuCopySecList_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopySecList.Click
        If Me.IsLoaded Then
            CopySecNo = SecNo
            MenuPasteSecList.IsEnabled = True
        End If
    End Sub
    Private Sub MenuPasteSecList_Click(sender As Object, e As RoutedEventArgs) Handles MenuPasteSecList.Click
        ' Requires a recorded source that is in range and differs from the current section; the
        ' reset value 0 fails the first test.
        If CopySecNo >= 1 And CopySecNo <= MaxSec And CopySecNo <> SecNo Then
            PasteSection()
            ResultsAreCurrent = False
            SetupSectionInputGrid()
            PlotChSec()
            MenuPasteSecList.IsEnabled = False
            CopySecNo = 0
            INeedSaved = True
        End If
    End Sub
    ''' <summary>
    ''' Copies geometry, Manning values, bank stations, all station/elevation points and the invert
    ''' from CopySecNo into SecNo. SecId, SectionType, reach lengths, coefficients, flows,
    ''' ineffective areas and bridge/culvert fields keep the target's own values. Callers must set
    ''' CopySecNo first.
    ''' </summary>
    Private Sub PasteSection()
        ChType(SecNo) = ChType(CopySecNo)
        CLSta(SecNo) = CLSta(CopySecNo)
        ChBWidth(SecNo) = ChBWidth(CopySecNo)
        SideSlopeL(SecNo) = SideSlopeL(CopySecNo)
        SideSlopeR(SecNo) = SideSlopeR(CopySecNo)
        ChDepth(SecNo) = ChDepth(CopySecNo)
        NvCh(SecNo) = NvCh(CopySecNo)
        NvLOB(SecNo) = NvLOB(CopySecNo)
        NvROB(SecNo) = NvROB(CopySecNo)
        BStaL(SecNo) = BStaL(CopySecNo)
        BStaR(SecNo) = BStaR(CopySecNo)
        For X = 0 To MaxSecPts
            StaEl(X, 0, SecNo) = StaEl(X, 0, CopySecNo)
            StaEl(X, 1, SecNo) = StaEl(X, 1, CopySecNo)
        Next
        ChInvEl(SecNo) = ChInvEl(CopySecNo)
    End Sub
    Private Sub ButAddSection_Click(sender As Object, e As RoutedEventArgs) Handles ButAddSection.Click
        If ImAddingReach Then
            Msg = "Please complete adding a Reach before adding Sections." & vbCr & "Press [Esc] to finish Reach."
            MessageBox.Show(Msg, "Add New Sections", MessageBoxButton.OK)
            Exit Sub
        End If
        If TotRch <= 0 Then
            Msg = "No existing reaches. Please add a Reach before adding Sections."
            MessageBox.Show(Msg, "Add New Sections", MessageBoxButton.OK)
            Exit Sub
        End If
        ' Stops one below MaxSec; if MaxSec were 100, no section could be added once 99 exist.
        If TotSec >= MaxSec - 1 Then
            Msg = "The total number of sections cannot exceed " + Format(MaxSec, "0") + "."
            MessageBox.Show(Msg, "Add New Sections", MessageBoxButton.OK)
            Exit Sub
        End If
        ' Unregistered installs are capped at six sections.
        If Not My.Settings.IsReg And TotSec >= 6 Then
            Msg = "Trial Version cannot exceed 6 Sections."
            MessageBox.Show(Msg, "Trial Version Limit", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        ' No section is created here; this only switches the window into section-adding mode with
        ' Channel as the type.
        ImAddingSections = True
        SecType = "Channel"
        ' When RInc is unset, it is StaInc divided by the summed ChRlc of all reaches; StaInc 100
        ' over reaches of 300 and 700 gives 0.1.
        If RInc = 0 Then
            ImAddingReach = False
            If TotRch > 0 Then
                Dim T As Single = 0.0
                For X = 1 To TotRch
                    T += ChRlc(X)
                Next
                RInc = StaInc / T
            End If
        End If
        SetUndoRedo("Add Section", False)
        ' Reach paths are found by a Name starting with "Reach"; the arrow cursor and no tooltip
        ' take their reach-editing cues away while sections are added.
        For Each Pth As Shapes.Path In Canvas1.Children.OfType(Of Shapes.Path)()
            Dim S As String = CStr(Pth.GetValue(FrameworkElement.NameProperty))
            If S.StartsWith("Reach") Then
                Pth.Cursor = Input.Cursors.Arrow
                Pth.ToolTip = Nothing
            End If
        Next
    End Sub
    ''' <summary>
    ''' Converts both screen points to world coordinates through XWorld/YWorld and returns the
    ''' straight-line distance; world offsets of 3 and 4 give 5.
    ''' </summary>
    Function GetDistBetweenTwoPts(P1 As Point, P2 As Point) As Double
        Dim dX As Double = XWorld(P2.X) - XWorld(P1.X)
        Dim dY As Double = YWorld(P2.Y) - YWorld(P1.Y)
        GetDistBetweenTwoPts = Math.Sqrt(dX * dX + dY * dY)
    End Function
    ''' <summary>
    ''' Opens an empty slot at Z by moving sections Z through the old last one up by one index, then
    ''' blanking Z.
    ''' </summary>
    Sub InsertSection(Z As Integer)
        ResultsAreCurrent = False
        INeedSaved = True
        TotSec += 1
        ' Runs downward so each entry moves before it is overwritten. With TotSec 4 and Z = 2,
        ' TotSec becomes 5 and copies run 4→5, 3→4, 2→3. Running upward would spread section Z
        ' into every slot.
        For X = TotSec To Z + 1 Step -1
            XcrdST(X) = XcrdST(X - 1)
            YcrdST(X) = YcrdST(X - 1)
            XcrdSB(X) = XcrdSB(X - 1)
            YcrdSB(X) = YcrdSB(X - 1)
            XcrdSCL(X) = XcrdSCL(X - 1)
            YcrdSCL(X) = YcrdSCL(X - 1)
            XcrdSC(X) = XcrdSC(X - 1)
            YcrdSC(X) = YcrdSC(X - 1)
            RiverSta(X) = RiverSta(X - 1)
            SectionType(X) = SectionType(X - 1)
            SecId(X) = SecId(X - 1)
            ChType(X) = ChType(X - 1)
            CLSta(X) = CLSta(X - 1)
            ChBWidth(X) = ChBWidth(X - 1)
            SideSlopeL(X) = SideSlopeL(X - 1)
            SideSlopeR(X) = SideSlopeR(X - 1)
            ChDepth(X) = ChDepth(X - 1)
            ChInvEl(X) = ChInvEl(X - 1)
            NvLOB(X) = NvLOB(X - 1)
            NvCh(X) = NvCh(X - 1)
            NvROB(X) = NvROB(X - 1)
            RlLOB(X) = RlLOB(X - 1)
            RlCh(X) = RlCh(X - 1)
            RlROB(X) = RlROB(X - 1)
            BStaL(X) = BStaL(X - 1)
            BStaR(X) = BStaR(X - 1)
            CContr(X) = CContr(X - 1)
            CExp(X) = CExp(X - 1)
            ChFlow(1, X) = ChFlow(1, X - 1)
            ChFlow(2, X) = ChFlow(2, X - 1)
            ChFlow(3, X) = ChFlow(3, X - 1)
            StaInEffL(0, X) = StaInEffL(0, X - 1)
            StaInEffL(1, X) = StaInEffL(1, X - 1)
            StaInEffR(0, X) = StaInEffR(0, X - 1)
            StaInEffR(1, X) = StaInEffR(1, X - 1)
            InEffLB(X) = InEffLB(X - 1)
            InEffRB(X) = InEffRB(X - 1)
            BrWid(X) = BrWid(X - 1)
            HCrdEl(X) = HCrdEl(X - 1)
            LCrdEl(X) = LCrdEl(X - 1)
            StaAbL(X) = StaAbL(X - 1)
            StaAbR(X) = StaAbR(X - 1)
            AbutSl(X) = AbutSl(X - 1)
            For Y = 1 To MaxPiers
                PierStaWid(Y, 0, X) = PierStaWid(Y, 0, X - 1)
                PierStaWid(Y, 1, X) = PierStaWid(Y, 1, X - 1)
            Next
            ScourD50(X) = ScourD50(X - 1)
            ScourAbutShp(X) = ScourAbutShp(X - 1)
            ScourPierShp(X) = ScourPierShp(X - 1)
            InvD(X) = InvD(X - 1)
            InvU(X) = InvU(X - 1)
            PRise(X) = PRise(X - 1)
            PSpan(X) = PSpan(X - 1)
            CuShape(X) = CuShape(X - 1)
            Nb(X) = Nb(X - 1)
            CulvMat(X) = CulvMat(X - 1)
            InlEdge(X) = InlEdge(X - 1)
            CLStaCulv(X) = CLStaCulv(X - 1)
            For Y = 0 To MaxSecPts
                StaEl(Y, 0, X) = StaEl(Y, 0, X - 1)
                StaEl(Y, 1, X) = StaEl(Y, 1, X - 1)
            Next
        Next
        ' Unlike ClearChannel, this empties SectionType. The coordinate arrays and RiverSta at Z
        ' are not reset, so they still hold the values of the section that moved up.
        SectionType(Z) = ""
        SecId(Z) = ""
        ChType(Z) = 0
        CLSta(Z) = 0
        ChBWidth(Z) = 0
        SideSlopeL(Z) = 0
        SideSlopeR(Z) = 0
        ChDepth(Z) = 0
        ChInvEl(Z) = 0
        NvLOB(Z) = 0
        NvCh(Z) = 0
        NvROB(Z) = 0
        RlLOB(Z) = 0
        RlCh(Z) = 0
        RlROB(Z) = 0
        BStaL(Z) = 0
        BStaR(Z) = 0
        ' New slots start with the default coefficients, matching ClearChannel.
        CContr(Z) = DefCContr
        CExp(Z) = DefCExp
        ChFlow(1, Z) = 0
        ChFlow(2, Z) = 0
        ChFlow(3, Z) = 0
        StaInEffL(0, Z) = 0
        StaInEffL(1, Z) = 0
        StaInEffR(0, Z) = 0
        StaInEffR(1, Z) = 0
        InEffLB(Z) = False
        InEffRB(Z) = False
        BrWid(Z) = 0
        HCrdEl(Z) = 0
        LCrdEl(Z) = 0
        StaAbL(Z) = 0
        StaAbR(Z) = 0
        AbutSl(Z) = 0
        For Y = 1 To MaxPiers
            PierStaWid(Y, 0, Z) = 0
            PierStaWid(Y, 1, Z) = 0
        Next
        ScourD50(Z) = 0
        ScourAbutShp(Z) = 0
        ScourPierShp(Z) = 0
        InvD(Z) = 0
        InvU(Z) = 0
        PRise(Z) = 0
        PSpan(Z) = 0
        CuShape(Z) = 0
        Nb(Z) = 0
        CulvMat(Z) = 0
        InlEdge(Z) = 0
        CLStaCulv(Z) = 0
        For Y = 0 To MaxSecPts
            StaEl(Y, 0, Z) = 0
            StaEl(Y, 1, Z) = 0
        Next
    End Sub
    Private Sub cmbStationInc_DropDownClosed(sender As Object, e As EventArgs) Handles cmbStationInc.DropDownClosed
        ' Val turns unreadable combo text into 0. RInc is recomputed as in ButAddSection, but only
        ' when reaches exist; otherwise it keeps its old value.
        StaInc = Val(cmbStationInc.Text)
        Dim T As Single = 0.0
        If TotRch > 0 Then
            For X = 1 To TotRch
                T += ChRlc(X)
            Next
            RInc = StaInc / T
        End If
    End Sub
    Private Sub ButNextSec_Click(sender As Object, e As RoutedEventArgs) Handles ButNextSec.Click
        ' Wraps from the last section back to the first. The grid, cross-section, plan and profile
        ' always redraw, while the plan and 3D views redraw only when their tab is shown.
        If SecNo < TotSec Then
            SecNo += 1
        Else
            SecNo = 1
        End If
        SetupSectionInputGrid()
        PlotChSec()
        RefreshPlan()
        PlotProf()
        If TabPlan.IsSelected Then PlotPlanNew()
        If Tab3D.IsSelected Then PlotChannel3D()
    End Sub
    Private Sub ButPrevSec_Click(sender As Object, e As RoutedEventArgs) Handles ButPrevSec.Click
        ' Wraps from the first section to the last; with TotSec 0, SecNo becomes 0.
        If SecNo > 1 Then
            SecNo -= 1
        Else
            SecNo = TotSec
        End If
        SetupSectionInputGrid()
        PlotChSec()
        RefreshPlan()
        PlotProf()
        If TabPlan.IsSelected Then PlotPlanNew()
        If Tab3D.IsSelected Then PlotChannel3D()
    End Sub
    Private Sub ChTw_DropDownClosed(sender As Object, e As EventArgs) Handles ChTw.DropDownClosed
        StartHG = ChTw.SelectedItem
        ' "Known Elevation" exposes rows 25 to 27 of ChInputGrid for editing, and any other choice
        ' hides them and makes them read-only. These indexes must match the grid's row layout.
        If StartHG = "Known Elevation" Then
            ChInputGrid.Rows(25).Visible = True : ChInputGrid.Rows(25).IsReadOnly = False
            ChInputGrid.Rows(26).Visible = True : ChInputGrid.Rows(26).IsReadOnly = False
            ChInputGrid.Rows(27).Visible = True : ChInputGrid.Rows(27).IsReadOnly = False
            ChInputGrid.Select(25, 0, False)
        Else
            ChInputGrid.Rows(25).Visible = False : ChInputGrid.Rows(25).IsReadOnly = True
            ChInputGrid.Rows(26).Visible = False : ChInputGrid.Rows(26).IsReadOnly = True
            ChInputGrid.Rows(27).Visible = False : ChInputGrid.Rows(27).IsReadOnly = True
            ChInputGrid.Select(25, 0, False)
        End If
        ResultsAreCurrent = False
        INeedSaved = True
    End Sub
    Private Sub ButFlowsOk_Click(sender As Object, e As RoutedEventArgs) Handles ButFlowsOk.Click
        ' Grid row X-1 holds section X and columns 1 to 3 hold the three profiles. Val gives 0 for
        ' non-numeric text, and negative flows are clamped to 0.
        For X = 1 To TotSec
            For Y = 1 To 3
                ChFlow(Y, X) = Val(FlowInputGrid(X - 1, Y))
                If ChFlow(Y, X) < 0 Then ChFlow(Y, X) = 0
            Next
        Next
        ResultsAreCurrent = False
        INeedSaved = True
        ' Refills the grid so it shows the cleaned values.
        UpdateFlowInputGrid()
    End Sub
    Private Sub ButFlowsClear_Click(sender As Object, e As RoutedEventArgs) Handles ButFlowsClear.Click
        Dim Z As Integer
        Z = FlowInputGrid.Selection.Column
        ' Column 0 is not a profile, and columns beyond 3 are ignored without a message.
        If Z = 0 Then
            Msg = "Please select a Profile column to clear"
            MessageBox.Show(Msg, "Clear Flows", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        If Z >= 1 And Z <= 3 Then
            Msg = "Clear Profile " + Z.ToString + "?"
            Dim R = MessageBox.Show(Msg, "Clear Flows", MessageBoxButton.YesNo, MessageBoxImage.Question)
            ' Only an explicit No cancels; Yes zeroes that profile's flow for every section.
            If R = vbNo Then Exit Sub
            For X = 1 To TotSec
                ChFlow(Z, X) = 0
            Next
            ResultsAreCurrent = False
            INeedSaved = True
            UpdateFlowInputGrid()
            ' Results grids are refreshed only when the results tab is showing.
            If TabResults.IsSelected Then UpdateResultsGrids()
        End If
    End Sub
End Class
