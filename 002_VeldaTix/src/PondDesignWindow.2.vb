Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    Friend WithEvents MainTab As System.Windows.Controls.TabControl

    ''' <summary>
    ''' The shape combo is shared, so its meaning depends on the main tab. On tab 1 it picks the
    ''' underground chamber model or shape, and on tab 2 it picks the riser or weir shape for the
    ''' current outlet.
    ''' </summary>
    Private Sub cmb_DropDownClosed(sender As Object, e As EventArgs) Handles ShapeCombo.DropDownClosed

        Select Case MainTab.SelectedIndex
            Case 1 'Pond Setup
                If PondChambersBut.IsChecked Then
                    ' Only storage index 2, underground, reacts here. Other storage types ignore
                    ' the combo.
                    Select Case StorageIndex
                        Case 2 'Underground
                            If UGByManuf(Rno) Then 'Set chamber specs by manuf and model
                                ' This test must run before UGModel is overwritten below. Picking
                                ' a different model zeroes the stored spacing and clearances,
                                ' while reselecting the same model keeps them.
                                If UGModel(Rno) <> ShapeCombo.SelectedIndex Then 'If model changes, reset spacing
                                    UGSpacing(Rno) = 0
                                    UGAbove(Rno) = 0
                                    UGBelow(Rno) = 0
                                    UGSides(Rno) = 0
                                    UGEnds(Rno) = 0
                                End If
                                ' The model is stored before GetChamberSpecs so the specs are
                                ' loaded for the newly chosen index.
                                UGModel(Rno) = ShapeCombo.SelectedIndex
                                GetChamberSpecs(UGModel(Rno))
                                ' At least one chamber and one row are kept, so a new model never
                                ' starts with a zero or negative count.
                                If Nb(Rno) <= 0 Then Nb(Rno) = 1
                                If UGRows(Rno) <= 0 Then UGRows(Rno) = 1
                                'Refresh input grid
                                SetupPondInput()
                                PondGrid.Focus()
                                PondGrid.Select(5, 0, True)
                            Else 'Set chamber specs for Custom manuf
                                ' For a custom circular chamber, row 4 is made equal to row 2
                                ' instead of being entered separately.
                                If ShapeCombo.SelectedItem = "Circular" Then
                                    PondGrid.Item(4, 0) = PondGrid.Item(2, 0)
                                    PondGrid.Focus()
                                    PondGrid.Select(5, 0, True)
                                End If
                            End If
                    End Select 'structure index
                End If


            Case 2 'Outlets table or chart
                Select Case OutletType
                    Case "Riser"
                        ' Only indices 0 to 2 are mapped. Any other index leaves RiserShape
                        ' unchanged.
                        Select Case ShapeCombo.SelectedIndex
                            Case 0
                                RiserShape(Rno) = "Circular"
                            Case 1
                                RiserShape(Rno) = "Box"
                            Case 2
                                RiserShape(Rno) = "Sloped"
                        End Select
                        'Refresh routines for inputs and help image
                        SetOutletsHelpImage()
                        SetupOutletsInput()
                        OutletsInputGrid.Focus()
                        OutletsInputGrid.Select(2, 0, True)
                    Case "Weir"


                        'Force element 2,0 and others types to zero
                        OutletsInputGrid.Item(2, 0) = "0"
                        OutletsInputGrid.Item(3, 0) = "0"
                        Select Case ShapeCombo.SelectedIndex
                            Case 0
                                'Reset weir input do not allow the change base on available data
                                WType(WI, Rno) = "Rectangular"
                                OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                                OutletsInputGrid.RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                                WSC(WI, Rno) = 0
                            Case 1
                                'Reset weir input do not allow the change base on available data
                                WType(WI, Rno) = "Cipoletti"
                                OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                                OutletsInputGrid.RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                                WSC(WI, Rno) = 0
                            Case 2
                                'Reset weir input do not allow the change base on available data
                                WType(WI, Rno) = "Broad Crested"
                                OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                                OutletsInputGrid.RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                                WSC(WI, Rno) = 0
                            Case 3
                                'Reset weir input do not allow the change base on available data
                                WType(WI, Rno) = "V-notch"
                                OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                                OutletsInputGrid.RowHeaders(3, 0) = "Notch Angle (Deg) = "
                                WSC(WI, Rno) = 0
                            Case 4
                                'Reset weir input do not allow the change base on available data
                                WType(WI, Rno) = "Compound"
                                ' Compound takes two values per row, so rows 2 and 3 are
                                ' overwritten with paired zeros in place of the single zeros set
                                ' above.
                                OutletsInputGrid.Item(2, 0) = "0, 0"
                                OutletsInputGrid.Item(3, 0) = "0, 0"
                                OutletsInputGrid.RowHeaders(2, 0) = "Crest Elev Dn, Up (" & UnitFeet & ") = "
                                OutletsInputGrid.RowHeaders(3, 0) = "Total Crest Length, X (" & UnitFeet & ") = "
                                ' WSC is reset in every weir case, so a type change never keeps
                                ' the earlier value.
                                WSC(WI, Rno) = 0
                        End Select
                        'Refresh routines for inputs and help image
                        SetupOutletsInput()
                        OutletsInputGrid.Focus()
                        OutletsInputGrid.Select(2, 0, True)
                    Case Else
                End Select
        End Select

    End Sub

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
        SetupOutletsOutputGrid()

    End Sub

    Private Sub OutletSchematicRadBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletSchematicRadBut.Checked

        If Not IsLoaded Then Exit Sub

        OutletsTab.SelectedIndex = 4
        SchematicXLabel.Visibility = Windows.Visibility.Visible
        SchematicYLabel.Visibility = Windows.Visibility.Visible
        AllStrucCheck.Visibility = Windows.Visibility.Collapsed
        TotalQCheck.Visibility = Windows.Visibility.Collapsed
        StructHGCheck.Visibility = Windows.Visibility.Visible
        EDLinesCheck.Visibility = Windows.Visibility.Visible
        TargetQCheck.Visibility = Windows.Visibility.Visible
        ShowVolCheck.Visibility = Windows.Visibility.Collapsed

        'Have to set these sizes twice for some reason
        SchematicDiagram.Height = SchematicHost.ActualHeight
        SchematicDiagram.Width = SchematicHost.ActualWidth
        SchematicDiagram.UpdateLayout()
        SchematicDiagram.Height = SchematicHost.ActualHeight
        SchematicDiagram.Width = SchematicHost.ActualWidth
        PlotNewSchematic()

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
        OutletsButtonSet(0)
        OutletType = "Culvert"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    Private Sub OutletsRiserBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletsRiserBut.Checked

        ' WI picks which weir slot is being edited. The riser is slot 1 and the weir menus are
        ' slots 2 to 4, and the shape combo writes WType and WSC at this index.
        WI = 1
        OutletsButtonSet(1)
        OutletType = "Riser"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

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

    Private Sub OutletsExfilBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletsExfilBut.Checked

        OutletsButtonSet(4)
        OutletType = "Exfil"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    Private Sub OutletsPerfBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletsPerfBut.Checked

        OutletsButtonSet(5)
        OutletType = "Perf"
        ' Perforations use the last slot, MaxOutlets, rather than one of the culvert or orifice
        ' slots.
        CI = MaxOutlets
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    Private Sub OutletsUserBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletsUserBut.Checked

        OutletsButtonSet(6)
        OutletType = "User"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    Private Sub OutletsTailBut_Checked(sender As Object, e As RoutedEventArgs) Handles OutletsTailBut.Checked

        OutletsButtonSet(7)
        OutletType = "Tailwater"
        SetupOutletsInput()
        SetOutletsHelpImage()

    End Sub

    Public Sub SetupEDGrid()

        'Setup flexgrid for Extended Detention output
        With EDGrid.RowHeaders
            .Columns(0).Width = New GridLength(50)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        End With
        EDGrid.Columns(1).Width = New GridLength(110)
        EDGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        EDGrid.Columns(1).HorizontalAlignment = HorizontalAlignment.Center
        EDGrid.ColumnHeaders.Rows(0).Height = "32"
        EDGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        EDGrid.ColumnHeaders.Rows(0).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        ' Both header cells hold the same title so AllowMerging joins them into one title spanning
        ' the two columns.
        EDGrid.ColumnHeaders.Rows(0).AllowMerging = True
        EDGrid.ColumnHeaders(0, 0) = "Extended Detention Storage (optional)"
        EDGrid.ColumnHeaders(0, 1) = "Extended Detention Storage (optional)"
        EDGrid.AllowMerging = AllowMerging.ColumnHeaders
        EDGrid.ColumnHeaders.Rows(1).Height = "40"
        EDGrid.ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        EDGrid.ColumnHeaders(1, 0) = "Description"
        ' vbCr puts the volume unit on a second header line, which is why this header row is
        ' taller at 40.
        EDGrid.ColumnHeaders(1, 1) = "Volume" & vbCr & "(" & UnitVol & ")"
        EDGrid.TopLeftCells(1, 0) = "Zone"
        EDGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Center
        EDGrid.Rows(0).Height = "25"
        EDGrid.Rows(1).Height = "25"
        EDGrid.RowHeaders(0, 0) = "1"
        EDGrid.RowHeaders(1, 0) = "2"
        EDGrid.AutoSizeColumns(0, OutletsInputGrid.Columns.Count - 1, 0)
        EDGrid.Columns(0).MinWidth = 20
        ' Column 0 is set to star width after AutoSizeColumns, so it fills the space left by the
        ' fixed 110 width of column 1. MinWidth keeps it from collapsing to nothing.
        EDGrid.Columns(0).Width = New GridLength(1, GridUnitType.Star)

        ' Grid rows 0 and 1 show zones 1 and 2 of the FSp arrays for the current Rno.
        EDGrid(0, 0) = FSpDescr(1, Rno)
        ' A blank description shows a default label in the grid only. FSpDescr itself is left
        ' blank.
        If FSpDescr(1, Rno) = "" Then EDGrid(0, 0) = "WQv"
        ' "#.#" shows at most one decimal, so 1234.56 displays as 1234.6.
        EDGrid(0, 1) = Format(FSpVol(1, Rno), "#.#")
        EDGrid(1, 0) = FSpDescr(2, Rno)
        If FSpDescr(2, Rno) = "" Then EDGrid(1, 0) = "CPv"
        EDGrid(1, 1) = Format(FSpVol(2, Rno), "#.#")

    End Sub

End Class
