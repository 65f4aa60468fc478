Imports C1.WPF.FlexGrid
Imports System.Deployment.Application
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Tab 0 shows the line, runoff, inlet and results input tabs; tab 1 shows only the crossing
    ''' input. On the plan the plan ribbon groups and readouts are shown again (the other views'
    ''' MouseUp handlers hide them after this call).
    ''' </summary>
    Private Sub SetInputTabs(ByVal Tab As Integer)
        ' Any value other than 1 counts as the line view, so both 0 and 2 show the four line input
        ' tabs.
        Dim Lines As Visibility = If(Tab = 1, Visibility.Collapsed, Visibility.Visible)
        TabLine.Visibility = Lines
        TabRunoff.Visibility = Lines
        TabInlet.Visibility = Lines
        TabResults.Visibility = Lines
        If Tab = 1 Then
            TabCrossing.Visibility = Visibility.Visible
            CrossInputGrid.Visibility = Visibility.Visible
            ' Selecting the crossing tab moves the selection off the line tabs, which have just
            ' been collapsed.
            TabCrossing.IsSelected = True
        Else
            TabCrossing.Visibility = Visibility.Collapsed
            ' Hidden keeps the crossing grid's layout space even though it is invisible, while the
            ' crossing tab itself is collapsed.
            CrossInputGrid.Visibility = Visibility.Hidden
            ' A runoff, inlet or results selection survives the switch; the line tab is selected
            ' only when none of those three is.
            If Not (TabRunoff.IsSelected Or TabInlet.IsSelected Or TabResults.IsSelected) Then TabLine.IsSelected = True
        End If
        If PlanTab.IsSelected Then
            GroupFont.Visibility = Visibility.Visible
            Units.Visibility = Visibility.Visible
            PlanViewOptions.Visibility = Visibility.Visible
            PlanViewLayout.Visibility = Visibility.Visible
            PipeColor.Visibility = Visibility.Visible
            ' Each surface's options group shows only while its own flag is on, and each Z box
            ' copies the visibility of its group.
            TINSurfaceOptions.Visibility = If(SurfaceON, Visibility.Visible, Visibility.Collapsed)
            ZText.Visibility = TINSurfaceOptions.Visibility
            TINSurfaceOptionsEx.Visibility = If(SurfaceONEx, Visibility.Visible, Visibility.Collapsed)
            ZTextEx.Visibility = TINSurfaceOptionsEx.Visibility
            StatusBarDx.Visibility = Visibility.Visible
            StatusBarDy.Visibility = Visibility.Visible
            DrArea.Visibility = Visibility.Visible
        End If
    End Sub

    ' The plan groups that only the plan view uses.
    Private Sub HidePlanGroups()
        GroupFont.Visibility = Visibility.Collapsed
        Units.Visibility = Visibility.Collapsed
        PlanViewOptions.Visibility = Visibility.Collapsed
        PlanViewLayout.Visibility = Visibility.Collapsed
        PipeColor.Visibility = Visibility.Collapsed
        TINSurfaceOptions.Visibility = Visibility.Collapsed
        ZText.Visibility = Visibility.Collapsed
        TINSurfaceOptionsEx.Visibility = Visibility.Collapsed
        ZTextEx.Visibility = Visibility.Collapsed
        CutFill.Visibility = Visibility.Collapsed
        StatusBarDx.Visibility = Visibility.Collapsed
        StatusBarDy.Visibility = Visibility.Collapsed
        DrArea.Visibility = Visibility.Collapsed
    End Sub

    Private Sub PlanTab_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles PlanTab.MouseUp
        ' Clicks in the plan itself bubble up here too; only the tab header switches the view.
        If e.Source IsNot sender Then Exit Sub
        SetInputTabs(0)
        ' The sheet is reset to the viewer's current size before the plan is redrawn.
        Canvas1.Height = ScrollViewer1.ActualHeight
        Canvas1.Width = ScrollViewer1.ActualWidth
        RefreshPlan()
    End Sub

    Private Sub ProfileTab_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles ProfileTab.MouseUp
        ' While IsEditingProfile is True, clicks on the profile tab do nothing, so the profile is
        ' not redrawn during an edit.
        If e.Source IsNot sender Or IsEditingProfile = True Then Exit Sub
        SetInputTabs(0)
        SetButLinesPrevNext()
        ' This runs after SetInputTabs, which may have just shown the plan groups if PlanTab is
        ' still selected.
        HidePlanGroups()
        XText.Visibility = Visibility.Visible
        YText.Visibility = Visibility.Visible
        Canvas2.Height = ScrollViewer2.ActualHeight
        Canvas2.Width = ScrollViewer2.ActualWidth
        ' UpdateLayout applies the new canvas size before YTicks is reset to 0 and DrawProfile
        ' runs.
        Canvas2.UpdateLayout()
        YTicks = 0
        DrawProfile()
    End Sub

    Private Sub ResultsTab_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles ResultsTab.MouseUp
        If e.Source IsNot sender Then Exit Sub
        SetInputTabs(0)
        HidePlanGroups()
        ' The report selection goes back to 0 each time the results view is opened.
        ReportNumber = 0
        UpdateResultsGrids()
    End Sub

    ''' <summary>
    ''' The demonstration network that an unregistered copy opens with: an outfall line and two
    ''' lines upstream of it, each with a curb inlet and a drainage area.
    ''' </summary>
    Private Sub LoadSampleProjectData()
        NewProject()
        ProjTitle = "Sample Project"
        For L As Integer = 1 To 3
            LastLineNo = L
            LineNo = L
            DnsLn(L) = L - 1
            ReachLengths(L) = {0, 150, 120, 100}(L) * SiFeetFactor
            Bearing(L) = {0, 0, 90, 0}(L)
            If L = 1 Then
                ReachStartXs(L) = xMin + (xMax - xMin) * 0.25
                YcrdD(L) = yMin + (yMax - yMin) * 0.5
            Else
                ' An upstream line starts where its downstream line ends, so line L - 1 must
                ' already be placed.
                ReachStartXs(L) = ReachEndXs(DnsLn(L))
                YcrdD(L) = Ycrd(DnsLn(L))
            End If
            ReachEndXs(L) = ReachStartXs(L) + ReachLengths(L) * Math.Cos(Bearing(L) * Math.PI / 180)
            Ycrd(L) = YcrdD(L) + ReachLengths(L) * Math.Sin(Bearing(L) * Math.PI / 180) * -1
            ' Elevations rise 1.5 per line: 101.5, 103 and 104.5 before scaling.
            EndElevations(L) = CSng((100 + 1.5 * L) * SiFeetFactor)
            ' The defaults are applied first, so the sample values on the following lines override
            ' them.
            SetLineDefaults(L)
            If L = 1 Then GroundElevationDown(L) = 99 * SiFeetFactor
            ' 18 divided by 12 gives a 1.5 rise, and the span is set equal to the rise.
            PRise(L) = 18 * SiFeetFactor / 12
            PSpan(L) = PRise(L)
            ' Type 1 is used only while SetInletDefaults runs and is then put back to 0.
            DefaultInletType = 1
            SetInletDefaults(L)
            DefaultInletType = 0
            Area(L) = CSng(0.5 * SIAcre)
            RC(L) = 0.7
            InTm(L) = 10
        Next
        InvD(1) = 95 * SiFeetFactor
        ' No line is selected, and the project is marked as not needing a save before the plan and
        ' grids are rebuilt.
        LineNo = 0
        INeedSaved.ProjectFile = False
        Initialize()
        DrawingExtents()
        RefreshPlan()
        UpdateLinesInputGrid()
    End Sub

End Class
