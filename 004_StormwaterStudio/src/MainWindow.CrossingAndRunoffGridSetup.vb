' Builds the crossing and runoff input panels as FlexGrid layouts: one editable value column per
' grid, with row-header labels that include the current unit strings. Both routines run in the
' same order. They format the header panels, clear the rows, install MyCellFactory, add a fixed
' set of rows, and label those rows by index. Then they place combo boxes and buttons straight
' into cells as cell values. The created controls are kept in window fields (CrossShape, ButCompC,
' Tr55Button, TcComboBox) so other handlers can reach them after setup.
Option Explicit On

Imports System.Xml.XPath
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Controls
Imports System.Windows.Documents

Partial Public Class MainWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Every call clears and rebuilds the rows, so values already typed are lost. CrossShape is
    ''' replaced by a new combo box that starts on "Circular".
    ''' </summary>
    Public Sub SetupCrossingInputGrid()
        Dim grd As GridPanel = CrossInputGrid.RowHeaders
        grd.Columns(0).Width = New GridLength(150)
        grd.Columns.Item(0).HorizontalAlignment = HorizontalAlignment.Right

        '*** Inputs column setup
        CrossInputGrid.Columns(0).Width = New GridLength(150)
        CrossInputGrid.Columns.Item(0).HorizontalAlignment = HorizontalAlignment.Center
        CrossInputGrid.Marquee.StrokeThickness = 1

        '*** Header stuff
        grd = CrossInputGrid.ColumnHeaders
        ' The string "25" becomes a number only through implicit conversion, which compiles only
        ' while Option Strict is off.
        grd.Rows(0).Height = "25"
        grd.Rows.Item(0).HorizontalAlignment = HorizontalAlignment.Center
        grd.Rows.Item(0).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        grd.Item(0, 0) = "Inputs"

        '*** Set Row 0 Crossing Items
        CrossInputGrid.TopLeftCells.Item(0, 0) = "Crossing Items"
        CrossInputGrid.TopLeftCells.Columns.Item(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
        CrossInputGrid.TopLeftCells.Columns.Item(0).HeaderFontFamily = New System.Windows.Media.FontFamily("Arial Bold")

        ' Rows are cleared before the cell factory is set and the rows are added again. The header
        ' assignments below then find exactly the rows they index.
        CrossInputGrid.Rows.Clear()
        CrossInputGrid.Visibility = Visibility.Visible

        CrossInputGrid.CellFactory = New MyCellFactory

        ' Ten rows give indices 0 to 9, matching the ten labels below. Adding a field means adding
        ' a row here and a label there.
        CrossInputGrid.Rows.Add(New Row)
        CrossInputGrid.Rows.Add(New Row)
        CrossInputGrid.Rows.Add(New Row)
        CrossInputGrid.Rows.Add(New Row)
        CrossInputGrid.Rows.Add(New Row)
        CrossInputGrid.Rows.Add(New Row)
        CrossInputGrid.Rows.Add(New Row)
        CrossInputGrid.Rows.Add(New Row)
        CrossInputGrid.Rows.Add(New Row)
        CrossInputGrid.Rows.Add(New Row)

        With CrossInputGrid
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).IsReadOnly = False
            .RowHeaders.Item(0, 0) = "Crossing Id "
            .RowHeaders.Item(1, 0) = "X Coord-A (" & UnitFeet & ") " 'X Coord - Upstream - A
            .RowHeaders.Item(2, 0) = "Y Coord-A (" & UnitFeet & ") " 'Y Coord - Upstream - A
            .RowHeaders.Item(3, 0) = "Bottom Elev-A (" & UnitFeet & ") "
            .RowHeaders.Item(4, 0) = "X Coord-B (" & UnitFeet & ") "  'X Coord - Downstream - B
            .RowHeaders.Item(5, 0) = "Y Coord-B (" & UnitFeet & ") "  'Y Coord - Downstream - B
            .RowHeaders.Item(6, 0) = "Bottom Elev-B (" & UnitFeet & ") "
            .RowHeaders.Item(7, 0) = "Crossing Shape "
            ' The shape row is read-only so its cell holds the combo box instead of typed text;
            ' the shape is read from CrossShape.
            .Rows.Item(7).IsReadOnly = True
            .RowHeaders.Item(8, 0) = "Rise (" & UnitIn & ") "
            .RowHeaders.Item(9, 0) = "Span (" & UnitIn & ") "
        End With

        CrossShape = New ComboBox
        CrossShape.Margin = New Thickness(-2, 1.5, -2, 1.5)
        CrossShape.Padding = New Thickness(5, 2, 0, 0)
        CrossShape.IsTabStop = False
        CrossShape.Background = CrossInputGrid.Background
        CrossShape.Items.Add("Circular")
        CrossShape.Items.Add("Rectangular")
        CrossShape.SelectedIndex = 0

        CrossInputGrid.Item(7, 0) = CrossShape
        ' The last column fills the remaining width by star sizing. If the grid has a single
        ' column, this replaces the width of 150 set above.
        CrossInputGrid.Columns(CrossInputGrid.Columns.Count - 1).MinWidth = 1.0
        CrossInputGrid.Columns(CrossInputGrid.Columns.Count - 1).Width = New GridLength(1.0, GridUnitType.Star)

    End Sub


    ''' <summary>
    ''' Row 0 is a read-only group row titled "Runoff", and rows 1 to 6 hold the fields. Column 0
    ''' takes input, and the narrow read-only column 1 hosts the helper buttons.
    ''' </summary>
    Public Sub SetupRunoffInputGrid()
    '*** format the row header column
    Dim grd As GridPanel = RunoffInputGrid.RowHeaders
        grd.Columns(0).Width = New GridLength(150)
        grd.Columns.Item(0).HorizontalAlignment = HorizontalAlignment.Right

        '*** Inputs column setup
        RunoffInputGrid.Columns(0).Width = New GridLength(100)
        RunoffInputGrid.Columns.Item(0).HorizontalAlignment = HorizontalAlignment.Center
        RunoffInputGrid.Columns(1).Width = New GridLength(50)
        RunoffInputGrid.Columns.Item(1).HorizontalAlignment = HorizontalAlignment.Center
        RunoffInputGrid.Marquee.StrokeThickness = 1

        '*** Header stuff
        grd = RunoffInputGrid.ColumnHeaders
        grd.Rows(0).Height = "25"
        grd.Rows.Item(0).HorizontalAlignment = HorizontalAlignment.Center
        grd.Rows.Item(0).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        ' The header shows LineNo at call time with no leading zeros, so 7 shows as "7" and 125 as
        ' "125". The routine must run again for the header to follow a new line number.
        grd.Item(0, 0) = Format(LineNo, "##0")

        '*** Set Row 0 Line Items
        RunoffInputGrid.TopLeftCells.Item(0, 0) = "Line Number "
        RunoffInputGrid.TopLeftCells.Columns.Item(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
        RunoffInputGrid.TopLeftCells.Columns.Item(0).HeaderFontFamily = New System.Windows.Media.FontFamily("Arial Bold")

        RunoffInputGrid.Rows.Clear()
        RunoffInputGrid.Visibility = Visibility.Visible

        RunoffInputGrid.CellFactory = New MyCellFactory
        RunoffInputGrid.Rows.Add(New GroupRow)
        ' Six data rows follow the group row, giving indices 1 to 6 for the labels below. CursorX
        ' is left at 7 after the loop.
        For CursorX = 1 To 6
            RunoffInputGrid.Rows.Add(New Row)
        Next CursorX
        With RunoffInputGrid
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).IsReadOnly = False
            .Columns(1).IsReadOnly = True
            .RowHeaders.Item(1, 0) = "Area Id "
            .RowHeaders.Item(2, 0) = "Known Q (" & UnitQ & ") "
            .RowHeaders.Item(3, 0) = "Drainage Area (" & UnitAcre & ") "
            .RowHeaders.Item(4, 0) = "Runoff Coefficient (C) "
            .RowHeaders.Item(5, 0) = "Tc Method "
            .RowHeaders.Item(6, 0) = "Inlet Time (min) "

        End With

        ' Add Tc method chooser combobox
        RunoffInputGrid.Item(0, 0) = "Runoff"
        ' The group row holds only the "Runoff" title and is kept from editing.
        RunoffInputGrid.Rows.Item(0).IsReadOnly = True

        ButCompC = New Button
        ButCompC.Content = "..."
        ButCompC.Margin = New Thickness(-3, 1, -2, 1)
        ButCompC.ToolTip = "Composite Runoff Coefficient"
        ' The composite-coefficient button sits beside the Runoff Coefficient row, in column 1 of
        ' row 4.
        RunoffInputGrid.Item(4, 1) = ButCompC

        Tr55Button = New Button
        Tr55Button.Content = "..."
        Tr55Button.Margin = New Thickness(-3, 1, -2, 1)
        Tr55Button.ToolTip = "Opens TR55 window"
        ' The TR55 button sits beside the Tc Method row, so both choices for row 5 stay on one
        ' line.
        RunoffInputGrid.Item(5, 1) = Tr55Button

        TcComboBox = New ComboBox
        TcComboBox.Margin = New Thickness(-3, 1, -2, 1)
        TcComboBox.Padding = New Thickness(5, 2, 0, 0)
        ' The background comes from LinesInputGrid, not RunoffInputGrid. No SelectedIndex is set,
        ' so unlike CrossShape this box starts with nothing selected.
        TcComboBox.Background = LinesInputGrid.Background
        TcComboBox.Items.Add("User")
        TcComboBox.Items.Add("TR55")

        RunoffInputGrid.Item(5, 0) = TcComboBox

        ' Merging is enabled for every area of the grid.
        RunoffInputGrid.AllowMerging = AllowMerging.All
        ' As in the crossing grid, the last column stretches to fill whatever width is left.
        RunoffInputGrid.Columns(RunoffInputGrid.Columns.Count - 1).MinWidth = 1.0
        RunoffInputGrid.Columns(RunoffInputGrid.Columns.Count - 1).Width = New GridLength(1.0, GridUnitType.Star)
    End Sub


End Class
