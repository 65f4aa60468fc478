' Responds to the pond design window's setup controls. When the shared outlet combo closes, the
' handler reads MainTab and, on the outlets tab, the OutletType string, then writes the chosen
' index into the per-record arrays indexed by Rno, rebuilds the matching input grid and moves
' focus into it. The two radio-button handlers switch the outlets tab to the plan/profile or
' schematic view, show the overlay check boxes that view uses, size the drawing surface to its
' host grid and replot. SetupEDGrid formats the four-zone extended detention grid and fills it
' from FSpDescr and FSpVol for record Rno.
Imports System.Windows
Imports System.Windows.Media

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

#Region "Setup Screen events"

    ''' <summary>
    ''' One combo serves several screens, so the meaning of SelectedIndex depends on the active tab.
    ''' Only tabs 1 and 2 are handled, and a close on any other tab does nothing.
    ''' </summary>
    Private Sub cmb_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles OutletTypeCombo.DropDownClosed

        Select Case MainTab.SelectedIndex

            Case 1   'Pond Chambers

                ' Only a checked chambers button with StorageIndex 2 acts here, and other storage
                ' indices fall through unchanged.
                If PondChambersBut.IsChecked = True Then
                    Select Case StorageIndex
                        Case 2
                            If UGByManuf(Rno) = True Then
                                ' The comparison runs before UGModel is overwritten. Picking a
                                ' different model zeroes spacing and the above, below, side and
                                ' end values, so dimensions from the old model are not kept, while
                                ' re-picking the same model keeps them.
                                If UGModel(Rno) <> OutletTypeCombo.SelectedIndex Then
                                    UGSpacing(Rno) = 0.0#
                                    UGAbove(Rno) = 0.0#
                                    UGBelow(Rno) = 0.0#
                                    UGSides(Rno) = 0.0#
                                    UGEnds(Rno) = 0.0#
                                End If
                                UGModel(Rno) = OutletTypeCombo.SelectedIndex
                                ' The new model index is stored first so GetChamberSpecs and
                                ' SetupPondInput both see it.
                                GetChamberSpecs(UGModel(Rno))
                                ' Counts are floored at 1 before the grid is rebuilt, for example
                                ' Nb = 0 becomes 1 and UGRows = -2 becomes 1.
                                If Nb(Rno) <= 0 Then Nb(Rno) = 1
                                If UGRows(Rno) <= 0 Then UGRows(Rno) = 1
                                Call SetupPondInput()
                                PondGrid.Focus()
                                PondGrid.Select(5, 0)
                            Else
                                ' Without a manufacturer model, a "Circular" choice copies grid
                                ' row 2 into row 4 and does not rebuild the grid.
                                If OutletTypeCombo.SelectedItem = "Circular" Then
                                    PondGrid(4, 0) = PondGrid(2, 0)
                                    PondGrid.Focus()
                                    PondGrid.Select(5, 0)
                                End If
                            End If
                    End Select
                End If

            Case 2   'Outlets

                Select Case OutletType
                    Case "Culvert"

                        ' The culvert index is stored in CSRPType(1, Rno), and it controls rows 11
                        ' and 12. Index 0 hides both and selects row 13, index 1 shows row 11 as
                        ' an elevation, and index 2 shows both rows as an invert elevation and a
                        ' diameter.
                        CSRPType(1, Rno) = OutletTypeCombo.SelectedIndex
                        Select Case CSRPType(1, Rno)

                            Case 0
                                OutletsInputGrid.Rows(11).Visible = False
                                OutletsInputGrid.Rows(12).Visible = False
                                OutletsInputGrid.Select(13, 0)

                            Case 1
                                OutletsInputGrid.Rows(11).Visible = True
                                OutletsInputGrid.Rows(12).Visible = False
                                OutletsInputGrid.RowHeaders(11, 0) = "Elevation (" & UnitFeet & ") = "
                                OutletsInputGrid(11, 0) = Format(CSRP(1, Rno), UnitFormat)
                                OutletsInputGrid.Select(11, 0)

                            Case 2
                                OutletsInputGrid.Rows(11).Visible = True
                                OutletsInputGrid.Rows(12).Visible = True
                                OutletsInputGrid.RowHeaders(11, 0) = "Invert Elev. (" & UnitFeet & ") = "
                                ' A stored invert of zero or less is treated as unset and defaults
                                ' to Ele(0, Rno) + 0.01 * SIFeetFactor. For example, Ele = 100 and
                                ' a factor of 1 give 100.01, formatted with UnitFormat.
                                If CSRP(1, Rno) > 0.0# Then
                                    OutletsInputGrid(11, 0) = Format(CSRP(1, Rno), UnitFormat)
                                Else
                                    OutletsInputGrid(11, 0) = Format(Ele(0, Rno) + 0.01 * SIFeetFactor, UnitFormat)
                                End If
                                OutletsInputGrid(12, 0) = Format(CSRPDia(1, Rno), UnitFormat)
                                OutletsInputGrid.Select(11, 0)

                        End Select

                    Case "Riser"

                        ' Indices 0 to 2 map to shape names, and any other index leaves RiserShape
                        ' unchanged. The help image is refreshed before SetupOutletsInput rebuilds
                        ' the grid.
                        Select Case OutletTypeCombo.SelectedIndex
                            Case 0 : RiserShape(Rno) = "Circular"
                            Case 1 : RiserShape(Rno) = "Box"
                            Case 2 : RiserShape(Rno) = "Sloped"
                        End Select
                        Call SetOutletsHelpImage()
                        Call SetupOutletsInput()
                        OutletsInputGrid.Focus()
                        OutletsInputGrid.Select(2, 0)

                    Case "Weir"

                        ' Rows 2 and 3 are reset to "0" before relabeling, so a value typed for
                        ' the previous weir type is not read under the new label. Every case
                        ' zeroes WSC. "Compound" leaves the row headers as they were. An index
                        ' outside 0 to 4 leaves WType unchanged but still clears the two rows.
                        OutletsInputGrid(2, 0) = "0"
                        OutletsInputGrid(3, 0) = "0"
                        Select Case OutletTypeCombo.SelectedIndex
                            Case 0
                                WType(WI, Rno) = "Rectangular"
                                OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                                OutletsInputGrid.RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                                WSC(WI, Rno) = 0.0#

                            Case 1
                                WType(WI, Rno) = "Cipoletti"
                                OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                                OutletsInputGrid.RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                                WSC(WI, Rno) = 0.0#

                            Case 2
                                WType(WI, Rno) = "Broad Crested"
                                OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                                OutletsInputGrid.RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                                WSC(WI, Rno) = 0.0#

                            Case 3
                                WType(WI, Rno) = "V-notch"
                                OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                                OutletsInputGrid.RowHeaders(3, 0) = "Notch Angle (Deg) = "
                                WSC(WI, Rno) = 0.0#

                            Case 4
                                WType(WI, Rno) = "Compound"
                                WSC(WI, Rno) = 0.0#

                        End Select

                        Call SetupOutletsInput()
                        OutletsInputGrid.Focus()
                        OutletsInputGrid.Select(2, 0)

                End Select

        End Select

    End Sub

#End Region


    ''' <summary>
    ''' The handler does nothing until the window has loaded, so a Checked event raised while the
    ''' window is being built does not size the canvas from layout values that are not ready yet.
    ''' </summary>
    Private Sub PlanProfRadBut_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles PlanProfRadBut.Checked
        If Me.IsLoaded = True Then
            OutletsTab.SelectedIndex = 6
            SchematicXLabel.Visibility = Visibility.Visible
            SchematicYLabel.Visibility = Visibility.Visible
            AllStrucCheck.Visibility = Visibility.Hidden
            TotalQCheck.Visibility = Visibility.Hidden
            FlowPathCheck.Visibility = Visibility.Hidden
            StructHGCheck.Visibility = Visibility.Hidden
            EDLinesCheck.Visibility = Visibility.Visible
            TargetQCheck.Visibility = Visibility.Visible
            ShowVolCheck.Visibility = Visibility.Hidden
            ShowPostHyd.Visibility = Visibility.Hidden
            ' UpdateLayout runs before the ActualHeight and ActualWidth reads so they are current.
            ' It runs again after resizing so PlotPondOutletsPlan draws on the new size.
            CanvasPlPr.UpdateLayout()
            ' With the expander open, the canvas takes the height of the grid's first row. With it
            ' collapsed, the canvas takes the whole grid height minus twice the expander height,
            ' for example 600 - 2 * 30 = 540.
            If Expander2.IsExpanded = True Then
                CanvasPlPr.Height = GridPlanProf.RowDefinitions(0).ActualHeight
            Else
                CanvasPlPr.Height = GridPlanProf.ActualHeight - 2 * Expander2.ActualHeight
            End If
            CanvasPlPr.Width = GridPlanProf.ActualWidth
            CanvasPlPr.UpdateLayout()
            Call PlotPondOutletsPlan()
        End If
    End Sub

    Private Sub OutletSchematicRadBut_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles OutletSchematicRadBut.Checked
        If Me.IsLoaded = True Then
            ' The sizing works as in the plan/profile handler but uses tab 4, Expander1 and
            ' DetailGrid. It also shows the flow-path and structure check boxes before
            ' PlotNewSchematic draws.
            OutletsTab.SelectedIndex = 4
            SchematicXLabel.Visibility = Visibility.Visible
            SchematicYLabel.Visibility = Visibility.Visible
            AllStrucCheck.Visibility = Visibility.Hidden
            TotalQCheck.Visibility = Visibility.Hidden
            FlowPathCheck.Visibility = Visibility.Visible
            StructHGCheck.Visibility = Visibility.Visible
            EDLinesCheck.Visibility = Visibility.Visible
            TargetQCheck.Visibility = Visibility.Visible
            ShowVolCheck.Visibility = Visibility.Hidden
            ShowPostHyd.Visibility = Visibility.Hidden
            SchematicDiagram.UpdateLayout()
            If Expander1.IsExpanded = True Then
                SchematicDiagram.Height = DetailGrid.RowDefinitions(0).ActualHeight
            Else
                SchematicDiagram.Height = DetailGrid.ActualHeight - 2 * Expander1.ActualHeight
            End If
            SchematicDiagram.Width = DetailGrid.ActualWidth
            SchematicDiagram.UpdateLayout()
            PlotNewSchematic()
        End If
    End Sub


#Region "Outlets Ribbon Buttons"


#End Region

    ''' <summary>
    ''' The grid holds four fixed zone rows with a description column and a volume column.
    ''' SetupEDGrid only formats and loads the grid and does not read edits back.
    ''' </summary>
    Public Sub SetupEDGrid()
        With EDGrid.RowHeaders   'Setup row header width and font type
            .Columns(0).Width = New System.Windows.GridLength(50)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        End With
        EDGrid.Columns(1).Width = New System.Windows.GridLength(110)
        EDGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        EDGrid.Columns(1).HorizontalAlignment = HorizontalAlignment.Center
        ' Both cells of header row 0 get the same text, and merging is enabled on the row and for
        ' column headers, so the title shows as one cell spanning both columns.
        EDGrid.ColumnHeaders.Rows(0).Height = "32"
        EDGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        EDGrid.ColumnHeaders.Rows(0).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        EDGrid.ColumnHeaders.Rows(0).AllowMerging = True
        EDGrid.ColumnHeaders(0, 0) = "Extended Detention Storage (optional)"
        EDGrid.ColumnHeaders(0, 1) = "Extended Detention Storage (optional)"
        EDGrid.AllowMerging = C1.WPF.FlexGrid.AllowMerging.ColumnHeaders

        EDGrid.ColumnHeaders.Rows(1).Height = "40"
        EDGrid.ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        EDGrid.ColumnHeaders(1, 0) = "Description"
        ' vbCr splits the volume header into two lines, which the 40-unit header row has room for.
        EDGrid.ColumnHeaders(1, 1) = "Volume" & vbCr & "(" & UnitVol & ")"

        EDGrid.TopLeftCells(1, 0) = "Zone"
        EDGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Center

        'Setup row heights
        EDGrid.Rows(0).Height = "25"
        EDGrid.Rows(1).Height = "25"
        EDGrid.Rows(2).Height = "25"
        EDGrid.Rows(3).Height = "25"

        EDGrid.RowHeaders(0, 0) = "1"
        EDGrid.RowHeaders(1, 0) = "2"
        EDGrid.RowHeaders(2, 0) = "3"
        EDGrid.RowHeaders(3, 0) = "4"

        EDGrid.AutoSizeColumns(0, OutletsInputGrid.Columns.Count - 1, 0) 'Fit contents
        EDGrid.Columns(0).MinWidth = 20    'Set minimum column width
        ' After auto-sizing, column 0 is set to a star width with a minimum of 20, so the
        ' description column takes whatever width column 1's fixed 110 leaves.
        EDGrid.Columns(0).Width = New System.Windows.GridLength(1, GridUnitType.Star)

        ' Grid rows 0 to 3 map to FSp slots 1 to 4. An empty description shows a default: "WQv"
        ' for row 0, "CPv" for row 1 and "Custom" for rows 2 and 3. Volumes are shown with at most
        ' one decimal, for example 1234.56 shows as "1234.6".
        EDGrid(0, 0) = FSpDescr(1, Rno)
        If FSpDescr(1, Rno) = "" Then EDGrid(0, 0) = "WQv"
        EDGrid(0, 1) = Format(FSpVol(1, Rno), "#.#")

        EDGrid(1, 0) = FSpDescr(2, Rno)
        If FSpDescr(2, Rno) = "" Then EDGrid(1, 0) = "CPv"
        EDGrid(1, 1) = Format(FSpVol(2, Rno), "#.#")

        EDGrid(2, 0) = FSpDescr(3, Rno)
        If FSpDescr(3, Rno) = "" Then EDGrid(2, 0) = "Custom"
        EDGrid(2, 1) = Format(FSpVol(3, Rno), "#.#")

        EDGrid(3, 0) = FSpDescr(4, Rno)
        If FSpDescr(4, Rno) = "" Then EDGrid(3, 0) = "Custom"
        EDGrid(3, 1) = Format(FSpVol(4, Rno), "#.#")

    End Sub

End Class
