' Builds the Inlets and Results tab grids of the main window as fixed property sheets. Each has a
' header column of labels, a data column headed by the current LineNo, and a hard-coded sequence
' of ordinary rows and GroupRow section titles. Both methods follow the same order: style the
' headers and column 0, clear and re-add the rows, label the row headers by index, put titles in
' the locked GroupRows, then give the last column star width. The inlet grid also gets
' MyCellFactory and five ComboBox fields placed in cells, with the bypass list built from LineNo,
' and it then calls SetupInletGroupRows.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow


#Region "Global Variables"
#End Region

#Region "Inlets Tab"
    ''' <summary>
    ''' Rebuilds the inlet input sheet from scratch, so it can run again; each call replaces the
    ''' rows and puts new ComboBox objects into InlTypecmb, InlLoccmb, InletBypassComboBox,
    ''' InlEdgecmb and HeadwallWeirComboBox.
    ''' </summary>
    Public Sub SetupInletsInputGrid()

        With InletsInputGrid.RowHeaders    'Format RowHeaders
            ' The header column and data column 0 both start at 150 units; column 0 can lose this
            ' width to star sizing at the end if it is also the last column.
            .Columns(0).Width = New GridLength(150)
            CType(.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Right
        End With

        With InletsInputGrid   'Format Regular Cells
            .Columns(0).Width = New GridLength(150)
            CType(.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Center
        End With
        InletsInputGrid.Marquee.StrokeThickness = 1

        With InletsInputGrid.ColumnHeaders  'Format ColumnHeaders
            .Rows(0).Height = 25
            CType(.Rows(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Center
            CType(.Rows(0), C1.WPF.FlexGrid.RowCol).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            ' Format with "##0" prints LineNo unpadded but with at least one digit: 7 gives "7", 0
            ' gives "0" and 1234 gives "1234".
            .Item(0, 0) = Format(LineNo, "##0") 'Header gets style by TopLeftCell
        End With

        InletsInputGrid.TopLeftCells.Item(0, 0) = "Line Number "     'Append Line Number # for 1st Column's heading
        ' The top-left caption is styled apart from ColumnHeaders, so it is right-aligned and bold
        ' beside the centered LineNo header.
        CType(InletsInputGrid.TopLeftCells.Columns(0), C1.WPF.FlexGrid.RowCol).HeaderHorizontalAlignment = HorizontalAlignment.Right
        CType(InletsInputGrid.TopLeftCells.Columns(0), C1.WPF.FlexGrid.RowCol).HeaderFontFamily = New System.Windows.Media.FontFamily("Arial Bold")

        ' Clearing first keeps a repeated call from appending a second set of 25 rows after the
        ' old ones, which would leave the index-based labels below on the old rows.
        InletsInputGrid.Rows.Clear()
        InletsInputGrid.Visibility = Visibility.Visible

        InletsInputGrid.CellFactory = New MyCellFactory

        ' The row order is the layout: 25 rows, indices 0 to 24, where 4, 7, 11, 13 and 20 are
        ' GroupRow section titles and the rest hold one input each. Every RowHeaders index, title
        ' and combo placement below is hard-coded to these positions, so inserting or removing a
        ' row shifts all of them.
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 0
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 1
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 2
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 3
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow())  'Row 4
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 5
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 6
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow())  'Row 7
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 8
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 9
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 10
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow())  'Row 11
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 12
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow())  'Row 13
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 14
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 15
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 16
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 17
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 18
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 19
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow())  'Row 20
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 21
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 22
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 23
        InletsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 24

        With InletsInputGrid    'Assign Column 0 items
            CType(.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Center
            ' Column 0 stays editable so inputs can be typed in; the title rows are locked one by
            ' one further down.
            CType(.Columns(0), C1.WPF.FlexGrid.RowCol).IsReadOnly = False

            .RowHeaders.Item(0, 0) = "Inlet Id "
            .RowHeaders.Item(1, 0) = "Inlet Type "
            .RowHeaders.Item(2, 0) = "Location "
            .RowHeaders.Item(3, 0) = "Bypass Target "

            ' Row 4 gets no label because it is a title row. The labels embed the unit strings as
            ' they are at this call, so a later unit change shows only if this method runs again
            ' or other code rewrites them.
            .RowHeaders.Item(5, 0) = "Total Inlet Length (" & UnitFeet & ") "
            .RowHeaders.Item(6, 0) = "Throat Height (" & UnitIn & ") "

            .RowHeaders.Item(8, 0) = "Opening Area (" & UnitArea & ") "
            .RowHeaders.Item(9, 0) = "Grate Width (" & UnitFeet & ") "
            .RowHeaders.Item(10, 0) = "Grate Length (" & UnitFeet & ") "

            .RowHeaders.Item(12, 0) = "Known Capacity (" & UnitQ & ") "

            .RowHeaders.Item(14, 0) = "Cross-Slope, Sx (" & UnitFeet & "/" & UnitFeet & ") "
            .RowHeaders.Item(15, 0) = "Gutter X-Slope, Sw (" & UnitFeet & "/" & UnitFeet & ") "
            .RowHeaders.Item(16, 0) = "Gutter Width (" & UnitFeet & ") "
            .RowHeaders.Item(17, 0) = "Local Depression, a (" & UnitIn & ") "
            .RowHeaders.Item(18, 0) = "Longitudinal Slope (" & UnitFeet & "/" & UnitFeet & ") "
            .RowHeaders.Item(19, 0) = "Manning's n "

            .RowHeaders.Item(21, 0) = "Inlet Edge "
            .RowHeaders.Item(22, 0) = "Overtopping Weir "
            .RowHeaders.Item(23, 0) = "Weir Elevation (" & UnitFeet & ") "
            .RowHeaders.Item(24, 0) = "Weir Length (" & UnitFeet & ") "
        End With

        ' Each section title goes into the data cell of its GroupRow, and the whole row is then
        ' set read-only so the title cannot be edited like an input.
        InletsInputGrid.Item(4, 0) = "Curb/Drop Curb"
        CType(InletsInputGrid.Rows.Item(4), C1.WPF.FlexGrid.RowCol).IsReadOnly = True       'Make the cell readonly
        InletsInputGrid.Item(7, 0) = "Grate/Drop Grate"
        CType(InletsInputGrid.Rows.Item(7), C1.WPF.FlexGrid.RowCol).IsReadOnly = True     'Make the cell readonly
        InletsInputGrid.Item(11, 0) = "Generic Inlet"
        CType(InletsInputGrid.Rows.Item(11), C1.WPF.FlexGrid.RowCol).IsReadOnly = True     'Make the cell readonly
        InletsInputGrid.Item(13, 0) = "Gutter"
        CType(InletsInputGrid.Rows.Item(13), C1.WPF.FlexGrid.RowCol).IsReadOnly = True     'Make the cell readonly
        InletsInputGrid.Item(20, 0) = "Headwall"
        CType(InletsInputGrid.Rows.Item(20), C1.WPF.FlexGrid.RowCol).IsReadOnly = True     'Make the cell readonly

        ' CONTROLS CREATED ON-THE-FLY SHOULD BE CREATED AND ADDED LAST AFTER ALL THE GRID'S ROW AND COLUMN SIZES ARE SET
        'For Inlets grid
        'Add the Inlet type combobox to g(1,0)
        InlTypecmb = New ComboBox
        ' Negative left and right margins stretch the combo slightly past the cell's inner edges;
        ' the background is copied from LinesInputGrid so the control matches that grid.
        InlTypecmb.Margin = New Thickness(-3, 1, -2, 1)
        InlTypecmb.Padding = New Thickness(5, 2, 0, 0)
        InlTypecmb.Background = LinesInputGrid.Background
        InlTypecmb.Items.Add("Manhole")
        ' This entry's text is built from DCurbOpening at this call and keeps that text until the
        ' combo is rebuilt.
        InlTypecmb.Items.Add("Curb - " & DCurbOpening)
        InlTypecmb.Items.Add("Grate")
        InlTypecmb.Items.Add("Combination")
        InlTypecmb.Items.Add("Drop Curb")
        InlTypecmb.Items.Add("Drop Grate")
        InlTypecmb.Items.Add("Generic")
        InlTypecmb.Items.Add("Headwall")
        InlTypecmb.Items.Add("None")
        ' Index 0 makes Manhole the default; the order of Items.Add calls fixes the index of each
        ' type.
        InlTypecmb.SelectedIndex = 0
        ' Storing the ComboBox object itself as the cell value places the control in the cell,
        ' while the field keeps a reference to it outside the grid.
        InletsInputGrid.Item(1, 0) = InlTypecmb

        'Add the location type combobox to g(2,0)
        InlLoccmb = New ComboBox
        InlLoccmb.Margin = New Thickness(-3, 1, -2, 1)
        InlLoccmb.Padding = New Thickness(5, 2, 0, 0)
        InlLoccmb.Background = LinesInputGrid.Background
        InlLoccmb.Items.Add("On Grade")
        InlLoccmb.Items.Add("Sag")
        ' On Grade is the default location.
        InlLoccmb.SelectedIndex = 0
        InletsInputGrid.Item(2, 0) = InlLoccmb

        'Add the bypass target combobox to g(3,0)
        InletBypassComboBox = New ComboBox
        InletBypassComboBox.Margin = New Thickness(-3, 1, -2, 1)
        InletBypassComboBox.Padding = New Thickness(5, 2, 0, 0)
        InletBypassComboBox.Background = LinesInputGrid.Background
        InletBypassComboBox.Items.Add("Offsite")
        Dim X As Integer = LineNo
        ConnectingScanIndex = 1
        ' The loop counts with the shared ConnectingScanIndex rather than a local, so afterwards
        ' that variable holds LineNo + 1 (4 in the example above), or 1 when LineNo is negative,
        ' for whatever code reads it next.
        Do Until ConnectingScanIndex > X
            InletBypassComboBox.Items.Add("Line " & ConnectingScanIndex.ToString)
            ConnectingScanIndex = ConnectingScanIndex + 1
        Loop
        ' Offsite is selected by default; any other index n maps to "Line n".
        InletBypassComboBox.SelectedIndex = 0
        InletsInputGrid.Item(3, 0) = InletBypassComboBox

        'Add the inlet edge type combobox to g(21,0)
        InlEdgecmb = New ComboBox
        InlEdgecmb.Margin = New Thickness(-3, 1, -2, 1)
        InlEdgecmb.Padding = New Thickness(5, 2, 0, 0)
        InlEdgecmb.Background = LinesInputGrid.Background
        InlEdgecmb.Items.Add("Projecting")
        InlEdgecmb.Items.Add("Square Edge")
        InlEdgecmb.Items.Add("Mitered")
        InlEdgecmb.Items.Add("Beveled Edge")
        ' Projecting is the default edge.
        InlEdgecmb.SelectedIndex = 0
        InletsInputGrid.Item(21, 0) = InlEdgecmb

        'Add the HW weir type combobox to g(22,0)
        HeadwallWeirComboBox = New ComboBox
        HeadwallWeirComboBox.Margin = New Thickness(-3, 1, -2, 1)
        HeadwallWeirComboBox.Padding = New Thickness(5, 2, 0, 0)
        HeadwallWeirComboBox.Background = LinesInputGrid.Background
        HeadwallWeirComboBox.Items.Add("No")
        HeadwallWeirComboBox.Items.Add("Yes")
        ' The overtopping weir defaults to No.
        HeadwallWeirComboBox.SelectedIndex = 0
        InletsInputGrid.Item(22, 0) = HeadwallWeirComboBox

        'To allow Column[last] to grow as TEXTBOX for editing, while at the same time remaining as LABEL otherwise, set its minwidth to 1
        InletsInputGrid.Columns(InletsInputGrid.Columns.Count - 1).MinWidth = 1
        ' Star width makes the last column take all remaining width; if the grid has a single
        ' column, that column is column 0 and this overrides the 150 set above.
        InletsInputGrid.Columns(InletsInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

        'Allow RowGroup (GroupRow with CollapseBox) setup and then run SetupInletGroupRows to define the GroupRow using Group1, Group2...
        SetupInletGroupRows()

    End Sub


#End Region

#Region "Results Tab"
    ''' <summary>
    ''' Builds the results sheet with the same styling steps as the inlet grid, but with 22 rows and
    ''' four section titles; this method sets no cell factory and places no controls.
    ''' </summary>
    Public Sub SetupResultsInputGrid()

        With ResultsInputGrid.RowHeaders    'Format RowHeaders
            .Columns(0).Width = New GridLength(150)
            CType(.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Right
        End With

        With ResultsInputGrid   'Format Regular Cells
            .Columns(0).Width = New GridLength(150)
            CType(.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Center
        End With

        With ResultsInputGrid.ColumnHeaders  'Format ColumnHeaders
            .Rows(0).Height = 25
            CType(.Rows(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Center
            CType(.Rows(0), C1.WPF.FlexGrid.RowCol).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            ' Uses the same "##0" header format as the inlet grid and shows the current LineNo.
            .Item(0, 0) = Format(LineNo, "##0")
        End With

        ResultsInputGrid.TopLeftCells.Item(0, 0) = "Line Number "
        CType(ResultsInputGrid.TopLeftCells.Columns(0), C1.WPF.FlexGrid.RowCol).HeaderHorizontalAlignment = HorizontalAlignment.Right
        CType(ResultsInputGrid.TopLeftCells.Columns(0), C1.WPF.FlexGrid.RowCol).HeaderFontFamily = New System.Windows.Media.FontFamily("Arial Bold")

        ' Clearing before adding keeps repeated calls at exactly 22 rows.
        ResultsInputGrid.Rows.Clear()
        ResultsInputGrid.Visibility = Visibility.Visible

        ' Layout: indices 0 to 21, with GroupRow titles at 1, 6, 13 and 19; the label and title
        ' indices below must stay in step with this order.
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 0
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow())  'Row 1
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 2
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 3
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 4
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 5
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow())  'Row 6
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 7
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 8
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 9
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 10
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 11
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 12
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow())  'Row 13
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 14
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 15
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 16
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 17
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 18
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow())  'Row 19
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 20
        ResultsInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row())  'Row 21

        With ResultsInputGrid    'Assign Column 0 items
            CType(.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = HorizontalAlignment.Center
            ' Column 0 is read-only here because this grid shows output values, unlike the
            ' editable inlet column.
            CType(.Columns(0), C1.WPF.FlexGrid.RowCol).IsReadOnly = True

            .RowHeaders.Item(0, 0) = "Line Id "

            ' The Tc label has a fixed minute unit and no trailing space, unlike the unit-driven
            ' labels below it.
            .RowHeaders.Item(2, 0) = "Tc (min)"
            .RowHeaders.Item(3, 0) = "Runoff (" & UnitQ & ") "
            .RowHeaders.Item(4, 0) = "Additional Q (" & UnitQ & ") "
            .RowHeaders.Item(5, 0) = "Total Q (" & UnitQ & ") "

            .RowHeaders.Item(7, 0) = "Pipe Size (" & UnitIn & ") "
            .RowHeaders.Item(8, 0) = "Pipe Slope (%) "
            .RowHeaders.Item(9, 0) = "Full Flow Capacity (" & UnitQ & ") "
            .RowHeaders.Item(10, 0) = "Ave Velocity (" & UnitVel & ") "
            .RowHeaders.Item(11, 0) = "Cover Down (" & UnitFeet & ") "
            .RowHeaders.Item(12, 0) = "Cover Up (" & UnitFeet & ") "

            .RowHeaders.Item(14, 0) = "HGL Down (" & UnitFeet & ") "
            .RowHeaders.Item(15, 0) = "HGL Up (" & UnitFeet & ") "
            .RowHeaders.Item(16, 0) = "HGL Junction (" & UnitFeet & ") "
            .RowHeaders.Item(17, 0) = "Surface Elev (" & UnitFeet & ") "
            .RowHeaders.Item(18, 0) = "Freeboard (" & UnitFeet & ") "

            .RowHeaders.Item(20, 0) = "Gutter Spread (" & UnitFeet & ") "
            .RowHeaders.Item(21, 0) = "Inlet Spread (" & UnitFeet & ") "
        End With

        ' These are the titles for the Flow, Conduit, Water Surface and Inlet sections, each on a
        ' locked GroupRow.
        ResultsInputGrid.Item(1, 0) = "Flow"
        CType(ResultsInputGrid.Rows.Item(1), C1.WPF.FlexGrid.RowCol).IsReadOnly = True
        ResultsInputGrid.Item(6, 0) = "Conduit"
        CType(ResultsInputGrid.Rows.Item(6), C1.WPF.FlexGrid.RowCol).IsReadOnly = True
        ResultsInputGrid.Item(13, 0) = "Water Surface"
        CType(ResultsInputGrid.Rows.Item(13), C1.WPF.FlexGrid.RowCol).IsReadOnly = True
        ResultsInputGrid.Item(19, 0) = "Inlet"
        CType(ResultsInputGrid.Rows.Item(19), C1.WPF.FlexGrid.RowCol).IsReadOnly = True

        'To allow Column[last] to grow as TEXTBOX for editing, while at the same time remaining as LABEL otherwise, set its minwidth to 1
        ResultsInputGrid.Columns(ResultsInputGrid.Columns.Count - 1).MinWidth = 1
        ' As in the inlet grid, the last column takes the remaining width through star sizing.
        ResultsInputGrid.Columns(ResultsInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub
#End Region

End Class
