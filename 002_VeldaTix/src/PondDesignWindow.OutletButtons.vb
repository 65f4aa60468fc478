Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Each of the four view buttons selects one OutletsTab page (table 0, trial 1, chart 2, help
    ''' 3), shows or hides the check boxes for that view, then fills the page. Among these four,
    ''' only the chart view shows the structure, total and target check boxes, only the trial view
    ''' shows ShowVolCheck, and EDLinesCheck is hidden in all of them.
    ''' </summary>
    Private Sub OutletTableRadBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletTableRadBut.Checked

        ' Checked can fire while the window is still being built, before IsLoaded is true. The
        ' guard stops the grid setup from running that early.
        If Not IsLoaded Then Exit Sub

        'Set up outputs table
        OutletsTab.SelectedIndex = 0
        SchematicXLabel.Visibility = Windows.Visibility.Collapsed
        SchematicYLabel.Visibility = Windows.Visibility.Collapsed
        AllStrucCheck.Visibility = Windows.Visibility.Collapsed
        TotalQCheck.Visibility = Windows.Visibility.Collapsed
        StructHGCheck.Visibility = Windows.Visibility.Collapsed
        EDLinesCheck.Visibility = Windows.Visibility.Collapsed
        TargetQCheck.Visibility = Windows.Visibility.Collapsed
        ShowVolCheck.Visibility = Windows.Visibility.Collapsed
        ' The table view rebuilds the output grid instead of drawing a plot.
        SetupOutletsOutputGrid()

    End Sub


    Private Sub OutletTrialRadBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletTrialRadBut.Checked

        OutletsTab.SelectedIndex = 1
        SchematicXLabel.Visibility = Windows.Visibility.Collapsed
        SchematicYLabel.Visibility = Windows.Visibility.Collapsed
        AllStrucCheck.Visibility = Windows.Visibility.Collapsed
        TotalQCheck.Visibility = Windows.Visibility.Collapsed
        StructHGCheck.Visibility = Windows.Visibility.Collapsed
        EDLinesCheck.Visibility = Windows.Visibility.Collapsed
        TargetQCheck.Visibility = Windows.Visibility.Collapsed
        ' ShowVolCheck is shown only here because its Click handler redraws this same trial plot.
        ShowVolCheck.Visibility = Windows.Visibility.Visible
        PlotTrialHyd()

    End Sub

    Private Sub OutletChartRadBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletChartRadBut.Checked

        OutletsTab.SelectedIndex = 2
        SchematicXLabel.Visibility = Windows.Visibility.Collapsed
        SchematicYLabel.Visibility = Windows.Visibility.Collapsed
        AllStrucCheck.Visibility = Windows.Visibility.Visible
        TotalQCheck.Visibility = Windows.Visibility.Visible
        StructHGCheck.Visibility = Windows.Visibility.Visible
        EDLinesCheck.Visibility = Windows.Visibility.Collapsed
        TargetQCheck.Visibility = Windows.Visibility.Visible
        ShowVolCheck.Visibility = Windows.Visibility.Collapsed
        ' The check boxes made visible above stay on screen only while this chart page is active,
        ' since every other view button collapses them.
        PlotStageDischarge()

    End Sub

    Private Sub OutletHelpRadBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletHelpRadBut.Checked

        OutletsTab.SelectedIndex = 3
        SchematicXLabel.Visibility = Windows.Visibility.Collapsed
        SchematicYLabel.Visibility = Windows.Visibility.Collapsed
        AllStrucCheck.Visibility = Windows.Visibility.Collapsed
        TotalQCheck.Visibility = Windows.Visibility.Collapsed
        StructHGCheck.Visibility = Windows.Visibility.Collapsed
        EDLinesCheck.Visibility = Windows.Visibility.Collapsed
        TargetQCheck.Visibility = Windows.Visibility.Collapsed
        ShowVolCheck.Visibility = Windows.Visibility.Collapsed
        ' Every outlet button also calls SetOutletsHelpImage after setting OutletType, so the help
        ' image is refreshed both here and on each outlet change.
        SetOutletsHelpImage()

    End Sub

    ''' <summary>
    ''' Keeps the outlet toggle buttons mutually exclusive. Index is 0 culvert, 1 riser, 2 orifice,
    ''' 3 weir, 4 exfil, 5 perf, 6 user and 7 tailwater.
    ''' </summary>
    Sub OutletsButtonSet(Index As Int32)

        If Not IsLoaded Then Exit Sub

        'force other buttons to be false
        Select Case Index
            ' Each case clears every toggle except the one for its own index. Orifice and weir are
            ' chosen from menus and have no toggle of their own, so cases 2 and 3 clear all six
            ' toggles. Setting IsChecked to False raises Unchecked, not Checked, so clearing a
            ' button does not re-enter these Checked handlers.
            Case 0 'culvert
                OutletsRiserBut.IsChecked = False
                OutletsExfilBut.IsChecked = False
                OutletsPerfBut.IsChecked = False
                OutletsUserBut.IsChecked = False
                OutletsTailBut.IsChecked = False
            Case 1 'riser
                OutletsCulvBut.IsChecked = False
                OutletsExfilBut.IsChecked = False
                OutletsPerfBut.IsChecked = False
                OutletsUserBut.IsChecked = False
                OutletsTailBut.IsChecked = False
            Case 2 'orifice
                OutletsCulvBut.IsChecked = False
                OutletsRiserBut.IsChecked = False
                OutletsExfilBut.IsChecked = False
                OutletsPerfBut.IsChecked = False
                OutletsUserBut.IsChecked = False
                OutletsTailBut.IsChecked = False
            Case 3 'weir
                OutletsCulvBut.IsChecked = False
                OutletsRiserBut.IsChecked = False
                OutletsExfilBut.IsChecked = False
                OutletsPerfBut.IsChecked = False
                OutletsUserBut.IsChecked = False
                OutletsTailBut.IsChecked = False
            Case 4 'exfil
                OutletsCulvBut.IsChecked = False
                OutletsRiserBut.IsChecked = False
                OutletsPerfBut.IsChecked = False
                OutletsUserBut.IsChecked = False
                OutletsTailBut.IsChecked = False
            Case 5 'perf
                OutletsCulvBut.IsChecked = False
                OutletsRiserBut.IsChecked = False
                OutletsExfilBut.IsChecked = False
                OutletsUserBut.IsChecked = False
                OutletsTailBut.IsChecked = False
            Case 6 'user
                OutletsCulvBut.IsChecked = False
                OutletsRiserBut.IsChecked = False
                OutletsExfilBut.IsChecked = False
                OutletsPerfBut.IsChecked = False
                OutletsTailBut.IsChecked = False
            Case 7 'tailwater
                OutletsCulvBut.IsChecked = False
                OutletsRiserBut.IsChecked = False
                OutletsExfilBut.IsChecked = False
                OutletsPerfBut.IsChecked = False
                OutletsUserBut.IsChecked = False
        End Select

        'Select first trial table column
        OutletsOutputGrid.Select(0, OutletsInputGrid.Columns.Count - 20)

    End Sub

    Private Sub OutletsCulvBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletsCulvBut.Checked

        If Not IsLoaded Then Exit Sub

        ' CI picks the outlet slot. The culvert is 1, the orifice menus are 2 to 4 and
        ' perforations use MaxOutlets. It is set before the input grid and help image are rebuilt.
        CI = 1
        ' OutletType must be set before SetupOutletsInput runs, because the step buttons read each
        ' grid row's meaning from OutletType, and the row layout comes from SetupOutletsInput.
        OutletsButtonSet(0)
        OutletType = "Culvert"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    ''' <summary>
    ''' This handler has no IsLoaded check and leaves CI unchanged. Riser edits in the step buttons
    ''' write the weir arrays at index WI.
    ''' </summary>
    Private Sub OutletsRiserBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletsRiserBut.Checked

        ' WI picks which weir slot is being edited. The riser is slot 1 and the weir menus are
        ' slots 2 to 4, and the shape combo writes WType and WSC at this index.
        WI = 1
        OutletsButtonSet(1)
        OutletType = "Riser"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    ''' <summary>
    ''' The three orifice menus map to CI 2, 3 and 4 and share button index 2. The step buttons use
    ''' CI as it is left here, whereas culvert edits reset CI to 1.
    ''' </summary>
    Private Sub MenuOrif1_Click(sender As Object, e As RoutedEventArgs) Handles MenuOrif1.Click

        CI = 2
        OutletsButtonSet(2)
        OutletType = "Orifice"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    Private Sub MenuOrif2_Click(sender As Object, e As RoutedEventArgs) Handles MenuOrif2.Click

        CI = 3
        OutletsButtonSet(2)
        OutletType = "Orifice"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    Private Sub MenuOrif3_Click(sender As Object, e As RoutedEventArgs) Handles MenuOrif3.Click

        CI = 4
        OutletsButtonSet(2)
        OutletType = "Orifice"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    ''' <summary>
    ''' The three weir menus map to WI 2, 3 and 4 and share button index 3. CI keeps whatever value
    ''' an earlier outlet choice gave it.
    ''' </summary>
    Private Sub MenuWeir1_Click(sender As Object, e As RoutedEventArgs) Handles MenuWeir1.Click

        WI = 2
        OutletsButtonSet(3)
        OutletType = "Weir"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub


    Private Sub MenuWeir2_Click(sender As Object, e As RoutedEventArgs) Handles MenuWeir2.Click

        WI = 3
        OutletsButtonSet(3)
        OutletType = "Weir"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    Private Sub MenuWeir3_Click(sender As Object, e As RoutedEventArgs) Handles MenuWeir3.Click

        WI = 4
        OutletsButtonSet(3)
        OutletType = "Weir"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    ''' <summary>
    ''' Exfil sets neither CI nor WI, so both keep the values from the last outlet chosen.
    ''' </summary>
    Private Sub OutletsExfilBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletsExfilBut.Checked

        OutletsButtonSet(4)
        OutletType = "Exfil"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    Private Sub OutletsPerfBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletsPerfBut.Checked

        ' The step buttons edit perforation rows 1 to 4 (CSR, CSN, CSI and RL) at index CI. For
        ' that reason CI must hold MaxOutlets before the input grid is rebuilt.
        OutletsButtonSet(5)
        OutletType = "Perf"
        ' Perforations use the last slot, MaxOutlets, rather than one of the culvert or orifice
        ' slots.
        CI = MaxOutlets
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    ''' <summary>
    ''' The step buttons' OutletType selection has no "User" case, so increase and decrease change
    ''' no field here. They still clear the stored routing results and rebuild the grid.
    ''' </summary>
    Private Sub OutletsUserBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletsUserBut.Checked

        OutletsButtonSet(6)
        OutletType = "User"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    ''' <summary>
    ''' Tailwater likewise has no case in the step buttons, so those buttons only clear results and
    ''' refresh the displays.
    ''' </summary>
    Private Sub OutletsTailBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletsTailBut.Checked

        OutletsButtonSet(7)
        OutletType = "Tailwater"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub


End Class
