' Builds the input grid for the current inlet InNo and then shows only the sections that apply to
' that inlet's type. SetupInInputGrid clears and rebuilds 22 rows. Group rows sit at indices 3, 6,
' 10, 17 and 19 and act as section headers. It labels the rows and puts three combo boxes into the
' type, location and discharge-method cells. It then calls SetupInletGroupRows, which expands or
' collapses those group rows by their index according to Inltype(InNo). That call has to come
' after the rows and InlLoccmb exist. UpdateInInputGrid is called last.
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class MainWindow
    Inherits Window


#Region "    Input "

    Public Sub SetupInInputGrid()

        ' The condition is always true, so the whole setup runs on every call.
        If 1 = 1 Then

            'InInputGrid

            With InInputGrid.RowHeaders
                .Columns(0).Width = New GridLength(150)
                .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
            End With

            With InInputGrid.Columns
                .Item(0).Width = New GridLength(150)
                .Item(0).HorizontalAlignment = HorizontalAlignment.Center
            End With

            InInputGrid.Marquee.StrokeThickness = 1

            With InInputGrid.ColumnHeaders
                .Rows(0).Height = "25"
                .Rows(0).HorizontalAlignment = HorizontalAlignment.Center
                .Rows(0).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
                ' Column header shows the inlet number with no leading zeros, e.g. InNo = 7 gives
                ' "7".
                .Item(0, 0) = Format(InNo, "##0")
            End With
            InInputGrid.TopLeftCells(0, 0) = "Inlet Number "
            InInputGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
            InInputGrid.TopLeftCells.Columns(0).HeaderFontFamily = New System.Windows.Media.FontFamily("Arial Bold")

            ' Clearing first means a repeated call rebuilds the same 22 rows instead of appending
            ' more, so the fixed indices used below stay valid.
            InInputGrid.Rows.Clear()

            InInputGrid.Visibility = Windows.Visibility.Visible

            InInputGrid.CellFactory = New MyCellFactory

            ' The order of these Add calls fixes every row index used later. Rows 0 to 2 are
            ' normal rows, then come group 3, rows 4 and 5, group 6, rows 7 to 9, group 10, rows
            ' 11 to 16, group 17, row 18, group 19, and rows 20 and 21.
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)

            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)

            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)

            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)

            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
            InInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)

            With InInputGrid

                .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                .Columns(0).IsReadOnly = False

                ' Indices 3, 6, 10, 17 and 19 are skipped here because those group rows get their
                ' section title in column 0 further down.
                .RowHeaders(0, 0) = "Inlet Id "
                .RowHeaders(1, 0) = "Inlet Type "
                .RowHeaders(2, 0) = "Location "
                .RowHeaders(4, 0) = "Total Inlet Length (" + UnitFeet + ") "
                .RowHeaders(5, 0) = "Throat Height (" + UnitIn + ") "
                .RowHeaders(7, 0) = "Opening Area (" + UnitArea + ") "
                .RowHeaders(8, 0) = "Grate Width (" + UnitFeet + ") "
                .RowHeaders(9, 0) = "Grate Length (" + UnitFeet + ") "
                .RowHeaders(11, 0) = "Cross-Slope, Sx (" + UnitFeet + "/" + UnitFeet + ") "
                .RowHeaders(12, 0) = "Gutter X-Slope, Sw (" + UnitFeet + "/" + UnitFeet + ") "
                .RowHeaders(13, 0) = "Gutter Width (" + UnitFeet + ") "
                .RowHeaders(14, 0) = "Local Depression, a (" + UnitIn + ") "
                .RowHeaders(15, 0) = "Longitudinal Slope (" + UnitFeet + "/" + UnitFeet + ") "
                .RowHeaders(16, 0) = "Manning's n "
                .RowHeaders(18, 0) = "Clog Factor (%) "
                .RowHeaders(20, 0) = "Discharge Method "
                .RowHeaders(21, 0) = "Maximum Depth (" + UnitIn + ") "

            End With

            ' Each group row shows its section title as the cell value and is read-only so the
            ' title cannot be edited.
            InInputGrid(3, 0) = "Curb/Drop Curb"
            InInputGrid.Rows(3).IsReadOnly = True

            InInputGrid(6, 0) = "Grate/Drop Grate"
            InInputGrid.Rows(6).IsReadOnly = True

            InInputGrid(10, 0) = "Gutter"
            InInputGrid.Rows(10).IsReadOnly = True

            InInputGrid(17, 0) = "Clogging"
            InInputGrid.Rows(17).IsReadOnly = True

            InInputGrid(19, 0) = "Discharge"
            InInputGrid.Rows(19).IsReadOnly = True

            ' The combo box object itself becomes the cell value. Its item order, 0 for "Show
            ' choices..." through 5 for "Drop Grate", matches the Case values 0 to 5 that
            ' SetupInletGroupRows tests on Inltype(InNo). Keep both in step if items change.
            InlTypecmb = New ComboBox
            InlTypecmb.Margin = New Thickness(-3, 1, -2, 1)
            InlTypecmb.Padding = New Thickness(5, 2, 0, 0)
            InlTypecmb.Background = InInputGrid.Background
            InlTypecmb.Items.Add("Show choices...")
            InlTypecmb.Items.Add("Curb - " & DCurbOpening)
            InlTypecmb.Items.Add("Grate")
            InlTypecmb.Items.Add("Combination")
            InlTypecmb.Items.Add("Drop Curb")
            InlTypecmb.Items.Add("Drop Grate")
            InlTypecmb.SelectedIndex = 0
            InInputGrid(1, 0) = InlTypecmb
            InInputGrid.Rows(1).IsReadOnly = True

            ' Location index 0 means On Grade and 1 means Sag. SetupInletGroupRows sets this index
            ' from InlSag(InNo) for the drop types.
            InlLoccmb = New ComboBox
            InlLoccmb.Margin = New Thickness(-3, 1, -2, 1)
            InlLoccmb.Padding = New Thickness(5, 2, 0, 0)
            InlLoccmb.Background = InInputGrid.Background
            InlLoccmb.Items.Add("On Grade")
            InlLoccmb.Items.Add("Sag")
            InlLoccmb.SelectedIndex = 0
            InInputGrid(2, 0) = InlLoccmb
            InInputGrid.Rows(2).IsReadOnly = True

            InMethodcmb = New ComboBox
            InMethodcmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
            InMethodcmb.Padding = New Thickness(5, 2, 0, 0)
            InMethodcmb.IsTabStop = False
            InMethodcmb.Background = WrInputGrid.Background
            InMethodcmb.Items.Add("Q vs Depth")
            InMethodcmb.Items.Add("Known Q")
            InMethodcmb.Items.Add("User-defined")
            InMethodcmb.SelectedIndex = 0
            InInputGrid(20, 0) = InMethodcmb
            InInputGrid.Rows(20).IsReadOnly = True

            With InInputGrid
                ' The last column takes all remaining width as a star size, with a minimum of 1,
                ' so the grid fills its space.
                .Columns(.Columns.Count - 1).MinWidth = 1
                .Columns(.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
            End With

            ' Must run after InlLoccmb is created, since SetupInletGroupRows reads and changes it.
            SetupInletGroupRows()

            UpdateInInputGrid()

            ' Starts with the first data cell selected.
            InInputGrid.Select(0, 0, False)

        End If

    End Sub

    ''' <summary>
    ''' Collapsing a group row hides the rows beneath it up to the next group row. Only the listed
    ''' sections stay visible for each inlet type. Sections 10, 17 and 19 (gutter, clogging,
    ''' discharge) are shown for every chosen type. The curb section 3 and grate section 6 depend on
    ''' the type. Any Inltype value outside 0 to 5 leaves the groups as they were.
    ''' </summary>
    Public Sub SetupInletGroupRows()

        Dim item As C1.WPF.FlexGrid.GroupRow
        ' Re-enabled on each call because cases 0 and 4 disable it and nothing else turns it back
        ' on.
        InlLoccmb.IsEnabled = True
        Select Case Inltype(InNo)

            Case 0 'No type chosen
                InlLoccmb.IsEnabled = False
                For Each item In InInputGrid.Rows.OfType(Of C1.WPF.FlexGrid.GroupRow)()
                    ' Every group row has an index of 3 or more, so all sections collapse and only
                    ' the id, type and location rows remain visible.
                    If item.Index >= 3 Then item.IsCollapsed = True
                Next

            Case 1 'Curb
                For Each item In InInputGrid.Rows.OfType(Of C1.WPF.FlexGrid.GroupRow)()
                    Select Case item.index
                        Case 3, 10, 17, 19
                            item.IsCollapsed = False
                        Case Else
                            item.IsCollapsed = True
                    End Select
                Next

            Case 2 'Grate
                For Each item In InInputGrid.Rows.OfType(Of C1.WPF.FlexGrid.GroupRow)()
                    Select Case item.index
                        Case 6, 10, 17, 19
                            item.IsCollapsed = False
                        Case Else
                            item.IsCollapsed = True
                    End Select
                Next


            ' Combination lists all five group indices, so every section is expanded.
            Case 3 'Combination
                For Each item In InInputGrid.Rows.OfType(Of C1.WPF.FlexGrid.GroupRow)()
                    Select Case item.index
                        Case 3, 6, 10, 17, 19
                            item.IsCollapsed = False
                        Case Else
                            item.IsCollapsed = True
                    End Select
                Next

            Case 4 'Drop Curb
                ' A drop curb is forced to Sag: the stored flag becomes 1, the combo shows index
                ' 1, and the user cannot change it.
                InlSag(InNo) = 1
                InlLoccmb.SelectedIndex = 1
                InlLoccmb.IsEnabled = False
                For Each item In InInputGrid.Rows.OfType(Of C1.WPF.FlexGrid.GroupRow)()
                    Select Case item.index
                        Case 3, 10, 17, 19
                            item.IsCollapsed = False
                        Case Else
                            item.IsCollapsed = True
                    End Select
                Next

            Case 5 'Drop Grate
                ' A drop grate keeps the stored location, so InlSag(InNo) = 0 shows On Grade and 1
                ' shows Sag. The combo stays enabled.
                InlLoccmb.SelectedIndex = InlSag(InNo)
                For Each item In InInputGrid.Rows.OfType(Of C1.WPF.FlexGrid.GroupRow)()
                    Select Case item.index
                        Case 6, 10, 17, 19
                            item.IsCollapsed = False
                        Case Else
                            item.IsCollapsed = True
                    End Select
                Next

        End Select

    End Sub

#End Region

End Class
