' Builds the culvert input grid from scratch: it sizes and labels the header areas, clears the
' rows and adds 31 rows in a fixed order with five group rows as section titles, then writes a
' label and unit text for each data row by its index. Rows that take a choice get a new ComboBox
' placed directly in column 0 of that row. Those combo boxes are kept in the window's fields
' (CulvShape, CulvInlet, CulvNv, CulvTopType, DischargeMethodBox, CulvTw, CulvScour), and each
' call replaces them with new instances. UpdateCulvInputGrid is called only after every row and
' combo box is in place, and the selection then moves to cell 0,0.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window

    Private Sub SetupCulvInputGrid()

        ' Keeps the culvert number at 1 or more before it is shown in the column header. For
        ' example, 0 or -3 becomes 1.
        If MainMod.CulvNo <= 0 Then MainMod.CulvNo = 1

        '+++++++++++++++++++++++++
        'Set up column widths
        'COLUMN 0
        Dim P = CulvInputGrid.RowHeaders
        ' The row header column is 140 pixels wide and right-aligned, so each label ends beside
        ' the value column. The trailing spaces in the labels act as a small gap.
        P.Columns(0).Width = New GridLength(140)
        P.Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        '
        CulvInputGrid.Columns(0).Width = New GridLength(180)
        CulvInputGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Left

        CulvInputGrid.Marquee.StrokeThickness = 1
        '
        '+++++++++++++++++++++++++
        'Setup Column Headers 
        Dim C = CulvInputGrid.ColumnHeaders
        C.Rows(0).Height = "25"
        C.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        C.Rows(0).FontFamily = New FontFamily("Arial Bold")
        ' The "#0" format always gives at least one digit. For example, culvert 12 shows as "12".
        C(0, 0) = Format(MainMod.CulvNo, "#0")
        '
        CulvInputGrid.TopLeftCells(0, 0) = "Culvert Number "
        CulvInputGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
        CulvInputGrid.TopLeftCells.Columns(0).HeaderFontFamily = New FontFamily("Arial Bold")

        '
        'Clear current rows
        CulvInputGrid.Rows.Clear()
        CulvInputGrid.Visibility = Windows.Visibility.Visible
        '
        'Add Cell Factory to support ComboBox
        CulvInputGrid.CellFactory = New MyCellFactory


        '
        CulvInputGrid.Rows.Add(New Row) 'Name
        ' Layout by index: 0 Name, 1 Culvert title, 2-11 culvert data, 12 Embankment title, 13-17
        ' embankment, 18 Discharge title, 19-22 discharge, 23 Tailwater title, 24-25 tailwater, 26
        ' Scour title, 27-30 scour. All later code addresses rows by these numbers, so inserting
        ' or removing a row here shifts every later index.
        CulvInputGrid.Rows.Add(New GroupRow) 'Culvert
        CulvInputGrid.Rows.Add(New Row) 'Shape
        CulvInputGrid.Rows.Add(New Row) 'inlet config
        CulvInputGrid.Rows.Add(New Row) 'material
        CulvInputGrid.Rows.Add(New Row) 'rise
        CulvInputGrid.Rows.Add(New Row) 'span
        CulvInputGrid.Rows.Add(New Row) 'start inv
        CulvInputGrid.Rows.Add(New Row) 'length
        CulvInputGrid.Rows.Add(New Row) 'end inv 
        CulvInputGrid.Rows.Add(New Row) 'no barrels
        CulvInputGrid.Rows.Add(New Row) 'skew angle

        'Embankment
        CulvInputGrid.Rows.Add(New GroupRow) 'embkt header
        CulvInputGrid.Rows.Add(New Row) 'top width
        CulvInputGrid.Rows.Add(New Row) 'top type
        CulvInputGrid.Rows.Add(New Row) 'top file
        CulvInputGrid.Rows.Add(New Row) 'top elev
        CulvInputGrid.Rows.Add(New Row) ' crest length 

        'Discharge
        CulvInputGrid.Rows.Add(New GroupRow)
        ' Rows 19-22 hold the discharge method, then Q min, Q max and Q increment.
        CulvInputGrid.Rows.Add(New Row)
        CulvInputGrid.Rows.Add(New Row)
        CulvInputGrid.Rows.Add(New Row)
        CulvInputGrid.Rows.Add(New Row)

        'Tailwater
        CulvInputGrid.Rows.Add(New GroupRow) 'tailwater
        ' Rows 24-25 hold the tailwater method and the tailwater elevation.
        CulvInputGrid.Rows.Add(New Row)
        CulvInputGrid.Rows.Add(New Row)

        'Scour section
        CulvInputGrid.Rows.Add(New GroupRow) 'scour
        ' Rows 27-30 hold drop height, soil type, the soil ratio and the plasticity index.
        CulvInputGrid.Rows.Add(New Row)
        CulvInputGrid.Rows.Add(New Row)
        CulvInputGrid.Rows.Add(New Row)
        CulvInputGrid.Rows.Add(New Row)


        With CulvInputGrid
            '
            'Column 0
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
            ' Column 0 is editable as a whole. Title rows and combo box rows are locked one by one
            ' further down.
            .Columns(0).IsReadOnly = False

            ' Labels are set by row index and must follow the order of the Rows.Add calls above.
            ' Rows 1, 12, 18, 23 and 26 are skipped because they carry their title in the cell
            ' instead. Unit text is joined in, so if UnitFeet were "ft" the Length label would
            ' read "Length (ft) ".
            .RowHeaders(0, 0) = "Name "
            .RowHeaders(2, 0) = "Shape "
            .RowHeaders(3, 0) = "Inlet Configuration "
            .RowHeaders(4, 0) = "Material "
            ' Rise and span use UnitIn, elevations and lengths use UnitFeet, and discharges use
            ' UnitQ.
            .RowHeaders(5, 0) = "Rise " + "(" + UnitIn + ") "
            .RowHeaders(6, 0) = "Span " + "(" + UnitIn + ") "
            .RowHeaders(7, 0) = "Invert Elev Dn " + "(" + UnitFeet + ") "
            .RowHeaders(8, 0) = "Length " + "(" + UnitFeet + ") "
            .RowHeaders(9, 0) = "Invert Elev Up " + "(" + UnitFeet + ") "
            .RowHeaders(10, 0) = "No. Barrels "
            .RowHeaders(11, 0) = "Skew Angle " + "(deg) "

            .RowHeaders(13, 0) = "Top Width " + "(" + UnitFeet + ") "
            .RowHeaders(14, 0) = "Roadway Profile "
            .RowHeaders(15, 0) = "Station-Elev Data "
            .RowHeaders(16, 0) = "Top Elev " + "(" + UnitFeet + ") "
            .RowHeaders(17, 0) = "Crest Length " + "(" + UnitFeet + ") "
            .RowHeaders(19, 0) = "Discharge Method "
            .RowHeaders(20, 0) = "Q min " + "(" + UnitQ + ") "
            .RowHeaders(21, 0) = "Q max " + "(" + UnitQ + ") "
            .RowHeaders(22, 0) = "Q increment " + "(" + UnitQ + ") "

            .RowHeaders(24, 0) = "Tailwater Method "
            .RowHeaders(25, 0) = "Tailwater Elev " + "(" + UnitFeet + ") "

            .RowHeaders(27, 0) = "Drop Height " + "(" + UnitFeet + ") "
            .RowHeaders(28, 0) = "Soil Type "
            .RowHeaders(29, 0) = "Soil (D84/D16)^0.5 "
            .RowHeaders(30, 0) = "Plasticity Index, PI "

        End With

        '+++++++++++++++++++++++++
        'First Column Name alignment, General Section headers
        CulvInputGrid(1, 0) = "Culvert"
        ' Each section title sits in column 0 of its group row, and that row is made read-only so
        ' the title cannot be edited.
        CulvInputGrid.Rows(1).IsReadOnly = True

        CulvInputGrid(12, 0) = "Embankment"
        CulvInputGrid.Rows(12).IsReadOnly = True

        CulvInputGrid(18, 0) = "Discharge"
        '+++++++++++++++++++++++++
        CulvInputGrid.Rows(18).IsReadOnly = True

        CulvInputGrid(23, 0) = "Tailwater"
        CulvInputGrid.Rows(23).IsReadOnly = True


        CulvInputGrid(26, 0) = "Scour (Optional)"
        CulvInputGrid.Rows(26).IsReadOnly = True

        ' The same pattern is repeated for every choice row. The negative horizontal margin
        ' stretches the combo box to the cell edges, and the grid's background makes it blend with
        ' the cell. IsTabStop False keeps it out of keyboard tab order.
        CulvShape = New ComboBox
        CulvShape.Margin = New Thickness(-2, 1.5, -2, 1.5)
        CulvShape.Padding = New Thickness(5, 2, 0, 0)
        CulvShape.IsTabStop = False
        CulvShape.Background = CulvInputGrid.Background
        CulvShape.Items.Add("Circular")
        CulvShape.Items.Add("Rectangular")
        CulvShape.Items.Add("Arch Pipe")
        CulvShape.Items.Add("Arch")
        CulvShape.Items.Add("Arch - Open Bottom")
        CulvShape.Items.Add("Elliptical")
        CulvShape.Items.Add("Circ - Embedded")
        CulvShape.Items.Add("Rect - Open Bottom")

        ' Each combo box starts on its first item. Here that item is Circular.
        CulvShape.SelectedIndex = 0
        ' A combo box row is made read-only so the grid itself does not start a text edit in that
        ' cell. The combo box placed there is what changes the value.
        CulvInputGrid.Rows(2).IsReadOnly = True
        CulvInputGrid(2, 0) = CulvShape


        '
        CulvInlet = New ComboBox
        CulvInlet.Margin = New Thickness(-2, 1.5, -2, 1.5)
        CulvInlet.Padding = New Thickness(5, 2, 0, 0)
        CulvInlet.IsTabStop = False

        CulvInlet.Background = CulvInputGrid.Background
        CulvInlet.Items.Add("Projecting")
        CulvInlet.Items.Add("Square Edge")
        CulvInlet.Items.Add("Mitered")
        CulvInlet.Items.Add("Beveled Edge")
        CulvInlet.SelectedIndex = 0
        CulvInputGrid.Rows(3).IsReadOnly = True
        CulvInputGrid(3, 0) = CulvInlet

        CulvNv = New ComboBox
        CulvNv.Margin = New Thickness(-2, 1.5, -2, 1.5)
        CulvNv.Padding = New Thickness(5, 2, 0, 0)
        CulvNv.IsTabStop = False
        CulvNv.Background = CulvInputGrid.Background
        CulvNv.Items.Add("Concrete")
        CulvNv.Items.Add("Corrugated Steel")
        CulvNv.Items.Add("Corrugated Aluminum")
        CulvNv.Items.Add("PVC")
        CulvNv.Items.Add("HDPE Pipe")
        CulvNv.Items.Add("Corrugated PE")
        CulvNv.SelectedIndex = 0
        CulvInputGrid.Rows(4).IsReadOnly = True
        CulvInputGrid(4, 0) = CulvNv


        CulvTopType = New ComboBox
        CulvTopType.Margin = New Thickness(-2, 1.5, -2, 1.5)
        CulvTopType.Padding = New Thickness(5, 2, 0, 0)
        CulvTopType.IsTabStop = False
        CulvTopType.Background = CulvInputGrid.Background
        CulvTopType.Items.Add("Constant Elevation")
        CulvTopType.Items.Add("Varied")
        CulvTopType.SelectedIndex = 0

        CulvInputGrid.Rows(14).IsReadOnly = True
        CulvInputGrid(14, 0) = CulvTopType

        '
        DischargeMethodBox = New ComboBox
        DischargeMethodBox.Margin = New Thickness(-2, 1.5, -2, 1.5)
        DischargeMethodBox.Padding = New Thickness(5, 2, 0, 0)
        DischargeMethodBox.IsTabStop = False
        DischargeMethodBox.Background = CulvInputGrid.Background
        ' Item order sets the index: 0 is QMin/QMax, 1 is User-defined and 2 is Rational Method.
        DischargeMethodBox.Items.Add("QMin, QMax")
        DischargeMethodBox.Items.Add("User-defined")
        DischargeMethodBox.Items.Add("Rational Method")
        DischargeMethodBox.SelectedIndex = 0
        CulvInputGrid.Rows(19).IsReadOnly = True
        CulvInputGrid(19, 0) = DischargeMethodBox
        '
        CulvTw = New ComboBox
        CulvTw.Margin = New Thickness(-2, 1.5, -2, 1.5)
        CulvTw.Padding = New Thickness(5, 2, 0, 0)
        CulvTw.IsTabStop = False
        CulvTw.Background = CulvInputGrid.Background
        ' The five fixed methods take indices 0-4. The loop below then adds "Channel 1" to
        ' "Channel Max" from index 5 on. For example, with Max = 3 the list has 8 items and index
        ' 7 is Channel 3. If Max is below 1, no channel items are added.
        CulvTw.Items.Add("Normal Depth")
        CulvTw.Items.Add("Critical Depth")
        CulvTw.Items.Add("(dc+D)/2")
        CulvTw.Items.Add("Crown")
        CulvTw.Items.Add("Known Elevation")
        '
        'Add channels to TW list
        For ItemIndex = 1 To Max
            'Add station, elev
            CulvTw.Items.Add("Channel " + Format(ItemIndex, "0"))

        Next

        ' The default tailwater method is Normal Depth.
        CulvTw.SelectedIndex = 0

        CulvInputGrid.Rows(24).IsReadOnly = True
        CulvInputGrid(24, 0) = CulvTw

        CulvScour = New ComboBox
        CulvScour.Margin = New Thickness(-2, 1.5, -2, 1.5)
        CulvScour.Padding = New Thickness(5, 2, 0, 0)
        CulvScour.IsTabStop = False
        CulvScour.Background = CulvInputGrid.Background
        CulvScour.Items.Add("Cohesionless")
        CulvScour.Items.Add("Cohesive")
        CulvScour.SelectedIndex = 0

        CulvInputGrid.Rows(28).IsReadOnly = True
        CulvInputGrid(28, 0) = CulvScour
        '
        'hide col 1
        CulvInputGrid.Columns(CulvInputGrid.Columns.Count - 1).MinWidth = 1
        ' The last column takes a star width, so it fills whatever width remains after column 0's
        ' 180 pixels. MinWidth 1 lets it shrink almost to nothing.
        CulvInputGrid.Columns(CulvInputGrid.Columns.Count - 1).Width = New System.Windows.GridLength(1, GridUnitType.Star)
        '
        'Populate
        UpdateCulvInputGrid()
        'Set current cell to 0,0:
        CulvInputGrid.Select(0, 0, False)

    End Sub

End Class
