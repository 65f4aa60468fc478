' Rebuilds the ChInputGrid FlexGrid as a one-column property sheet for the section at SecNo,
' picking a channel, bridge, culvert or inline-weir layout from SectionType(SecNo). It first
' zeroes some StaEl and ChInvEl slots if ImAdjusting is set. When no reaches or sections exist, it
' disables navigation and hides the grid. Otherwise it clears and re-adds the rows, writes labels
' into the row-header column, embeds ComboBoxes for fields chosen from a list, and then calls the
' matching Update...InputGrid routine. The row indices used for headers, captions and ComboBoxes
' must match the order in which rows are added, and SetupQuickResultsGrid runs last whenever
' sections exist.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Microsoft.Win32

Imports System.Data
Imports System.Linq

Imports System.Xml.XPath
Imports System.Windows.Markup
Imports C1.WPF



Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Reads SecNo, TotRch, TotSec and SectionType, so they must already describe the section to
    ''' show. Each call discards every grid row and builds new ComboBoxes with SelectedIndex 0, so
    ''' earlier cell contents and combo choices do not survive into the new layout.
    ''' </summary>
    Sub SetupSectionInputGrid()
        ' Local aliases: ResultsGrid is the row-header panel that holds the field labels, and
        ' Ch2InputGrid is the column-header panel that shows the section number.
        Dim ResultsGrid As GridPanel
        Dim Ch2InputGrid As GridPanel

        '-- Initialize arrays --
        If ImAdjusting Then
            ' The flag is cleared here, so the zeroing below runs once each time ImAdjusting is
            ' raised, not on every rebuild.
            ImAdjusting = False

            ' For each point 1..MaxSecPts, zeroes index 0 of the third dimension in
            ' second-dimension slots 0 and 1; point index 0 is left as it was.
            For X = 1 To MaxSecPts
                StaEl(X, 0, 0) = 0 : StaEl(X, 1, 0) = 0
            Next X
            ChInvEl(0) = 0
        End If

        ' Have any channel cross sections been entered?
        If TotRch = 0 Or TotSec = 0 Then
            ' With zero reaches or zero sections there is nothing to edit, so navigation and OK
            ' are disabled and the grid is hidden. Either count being 0 is enough to take this
            ' path.
            ButNextSec.IsEnabled = False
            ButPrevSec.IsEnabled = False
            ButChSectOk.IsEnabled = False
            ChInputGrid.Visibility = Visibility.Hidden
            ChInputLabel.Content = "Section Input"
        Else
            ' Setup section input grid dimensions
            ResultsGrid = ChInputGrid.RowHeaders
            ' Labels sit right-aligned in a 135-wide header column so they butt against the
            ' 185-wide, left-aligned value column set just below.
            ResultsGrid.Columns(0).Width = New System.Windows.GridLength(135)
            ResultsGrid.Columns(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Right
            ChInputGrid.Columns(0).Width = New System.Windows.GridLength(185)
            ChInputGrid.Columns(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Left
            ChInputGrid.Marquee.StrokeThickness = 1

            ' Setup column headers
            Ch2InputGrid = ChInputGrid.ColumnHeaders
            Ch2InputGrid.Rows(0).Height = "25"
            Ch2InputGrid.Rows(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Center
            Ch2InputGrid.Rows(0).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
            ' The "#0" format always prints at least one digit, e.g. SecNo 12 gives "12" and SecNo
            ' 0 gives "0".
            Ch2InputGrid(0, 0) = Format(SecNo, "#0")
            ' The top-left corner cell captions the column header, so the header row reads
            ' "Section Number" followed by the number.
            ChInputGrid.TopLeftCells(0, 0) = "Section Number "
            ChInputGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = System.Windows.HorizontalAlignment.Right
            ChInputGrid.TopLeftCells.Columns(0).HeaderFontFamily = New System.Windows.Media.FontFamily("Arial Bold")

            ' Now build the grid rows properties
            ChInputGrid.Rows.Clear()
            ' The rows were cleared just above, so each branch builds from index 0, and every
            ' hard-coded row index below equals the position of its Rows.Add call.
            ChInputGrid.Visibility = Visibility.Visible

            ' Set up grid based on section type
            Select Case SectionType(SecNo)
                ' An empty SectionType falls back to the channel layout. A value matching no Case
                ' adds no rows, which leaves the grid visible but empty and keeps whatever label
                ' it had before.
                Case "Channel", ""
                    ChInputLabel.Content = "Channel Section Input"
                    ' Only the Channel and Culvert branches assign MyCellFactory; Bridge and Weir
                    ' keep whatever CellFactory the grid last had.
                    ChInputGrid.CellFactory = New MyCellFactory
                    ' The channel layout has 28 rows, indices 0–27. GroupRows at 2, 6, 13, 17, 20
                    ' and 23 act as captions, and the header assignments below skip exactly those
                    ' indices.
                    ChInputGrid.Rows.Add(New Row)      '  River Station
                    ChInputGrid.Rows.Add(New Row)      '  Name
                    ChInputGrid.Rows.Add(New GroupRow) '  Reach Lengths
                    ChInputGrid.Rows.Add(New Row)      '    Left Overbank
                    ChInputGrid.Rows.Add(New Row)      '    Channel
                    ChInputGrid.Rows.Add(New Row)      '    Right Overbank
                    ChInputGrid.Rows.Add(New GroupRow) '  Channel Section
                    ChInputGrid.Rows.Add(New Row)      '    Shape
                    ChInputGrid.Rows.Add(New Row)      '    Bottom Width
                    ChInputGrid.Rows.Add(New Row)      '    Side Slope Left
                    ChInputGrid.Rows.Add(New Row)      '    Side Slope Right
                    ChInputGrid.Rows.Add(New Row)      '    Total Depth
                    ChInputGrid.Rows.Add(New Row)      '    Low Elevation
                    ChInputGrid.Rows.Add(New GroupRow) '  Manning's n-values
                    ChInputGrid.Rows.Add(New Row)      '    Left Overbank
                    ChInputGrid.Rows.Add(New Row)      '    Channel
                    ChInputGrid.Rows.Add(New Row)      '    Right Overbank
                    ChInputGrid.Rows.Add(New GroupRow) '  Bank Stations
                    ChInputGrid.Rows.Add(New Row)      '    Left
                    ChInputGrid.Rows.Add(New Row)      '    Right
                    ChInputGrid.Rows.Add(New GroupRow) '  Contraction/Expansion Coefficients
                    ChInputGrid.Rows.Add(New Row)      '    Contraction
                    ChInputGrid.Rows.Add(New Row)      '    Expansion
                    ChInputGrid.Rows.Add(New GroupRow) '  Tailwater
                    ChInputGrid.Rows.Add(New Row)      '    Tailwater Method
                    ChInputGrid.Rows.Add(New Row)      '    TW Elev Prof 1
                    ChInputGrid.Rows.Add(New Row)      '    TW Elev Prof 2
                    ChInputGrid.Rows.Add(New Row)      '    TW Elev Prof 3

                    With ChInputGrid
                        .Columns(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Left
                        .Columns(0).IsReadOnly = False
                        ' Length and elevation labels embed UnitFeet so they show the current
                        ' unit; dimensionless rows such as side slopes, n-values and coefficients
                        ' carry no unit.
                        .RowHeaders(0, 0) = "River Station (" & UnitFeet & ") "
                        .RowHeaders(1, 0) = "Name "
                        .RowHeaders(3, 0) = "Left Overbank (" & UnitFeet & ") "
                        .RowHeaders(4, 0) = "Channel (" & UnitFeet & ") "
                        .RowHeaders(5, 0) = "Right Overbank (" & UnitFeet & ") "
                        .RowHeaders(7, 0) = "Section Type "
                        .RowHeaders(8, 0) = "Bottom Width (" & UnitFeet & ") "
                        .RowHeaders(9, 0) = "Side Slope Left, z:1 "
                        .RowHeaders(10, 0) = "Side Slope Right, z:1 "
                        .RowHeaders(11, 0) = "Total Depth (" & UnitFeet & ") "
                        .RowHeaders(12, 0) = "Invert Elevation (" & UnitFeet & ") "
                        .RowHeaders(14, 0) = "Left Overbank "
                        .RowHeaders(15, 0) = "Channel "
                        .RowHeaders(16, 0) = "Right Overbank "
                        .RowHeaders(18, 0) = "Left Overbank "
                        .RowHeaders(19, 0) = "Right Overbank "
                        .RowHeaders(21, 0) = "Contraction "
                        .RowHeaders(22, 0) = "Expansion "
                        .RowHeaders(24, 0) = "Tailwater Method "
                        .RowHeaders(25, 0) = "Tw Elev Prof 1 (" & UnitFeet & ") "
                        .RowHeaders(26, 0) = "Tw Elev Prof 2 (" & UnitFeet & ") "
                        .RowHeaders(27, 0) = "Tw Elev Prof 3 (" & UnitFeet & ") "

                    End With

                    ' Group captions are written into the data column, and their rows are made
                    ' read-only so the caption text cannot be edited like a value.
                    ChInputGrid(2, 0) = "Reach Lengths"
                    ChInputGrid.Rows(2).IsReadOnly = True
                    ChInputGrid(6, 0) = "Channel Section"
                    ChInputGrid.Rows(6).IsReadOnly = True
                    ChInputGrid(13, 0) = "Manning's n-values"
                    ChInputGrid.Rows(13).IsReadOnly = True
                    ChInputGrid(17, 0) = "Bank Stations"
                    ChInputGrid.Rows(17).IsReadOnly = True
                    ChInputGrid(20, 0) = "Contr/Exp Coefficients"
                    ChInputGrid.Rows(20).IsReadOnly = True
                    ChInputGrid(23, 0) = "Tailwater"
                    ChInputGrid.Rows(23).IsReadOnly = True

                    ' The ComboBox is kept in the ChShape field and placed directly in cell (7,0).
                    ' The negative horizontal margin stretches it to the cell edges, and IsTabStop
                    ' False keeps it out of keyboard tab order.
                    ChShape = New ComboBox
                    ChShape.Margin = New Thickness(-2, 1.5, -2, 1.5)
                    ChShape.Padding = New Thickness(5, 2, 0, 0)
                    ChShape.IsTabStop = False
                    ChShape.Background = ChInputGrid.Background
                    ChShape.Items.Add("Trapezoidal")
                    ChShape.Items.Add("User-defined")
                    ' Index 0 selects "Trapezoidal" as the default; item order fixes the mapping 0
                    ' = Trapezoidal, 1 = User-defined.
                    ChShape.SelectedIndex = 0
                    ChInputGrid(7, 0) = ChShape
                    ' The grid treats this row as read-only, so the value is chosen through the
                    ' embedded ComboBox, not the grid's own cell editor.
                    ChInputGrid.Rows(7).IsReadOnly = True

                    ' Items are added in a fixed order, so SelectedIndex 0, 1 and 2 mean Normal
                    ' Depth, Critical Depth and Known Elevation; index 0 is the default.
                    ChTw = New ComboBox
                    ChTw.Margin = New Thickness(-2, 1.5, -2, 1.5)
                    ChTw.Padding = New Thickness(5, 2, 0, 0)
                    ChTw.IsTabStop = False
                    ChTw.Background = ChInputGrid.Background
                    ChTw.Items.Add("Normal Depth")
                    ChTw.Items.Add("Critical Depth")
                    ChTw.Items.Add("Known Elevation")
                    ChTw.SelectedIndex = 0
                    ChInputGrid(24, 0) = ChTw
                    ChInputGrid.Rows(24).IsReadOnly = True

                    ' Giving the last column a star width with MinWidth 1 makes it fill whatever
                    ' width the grid has left after the header column.
                    ChInputGrid.Columns(ChInputGrid.Columns.Count - 1).MinWidth = 1
                    ChInputGrid.Columns(ChInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

                    ' Called only after every row, header and ComboBox above exists. Select(1, 0)
                    ' then puts the cursor on the Name row.
                    UpdateSecInputGrid()
                    ChInputGrid.Select(1, 0)
                Case "Bridge"
                    ChInputLabel.Content = "Bridge Section Input"
                    ' The bridge layout has fixed rows 0–12, then two rows per pier starting at
                    ' 13, then the scour caption and two scour rows. An abutment-shape row is
                    ' appended after the With block.
                    ChInputGrid.Rows.Add(New Row)      '  River Station
                    ChInputGrid.Rows.Add(New Row)      '  Name
                    ChInputGrid.Rows.Add(New GroupRow) '  Reach Lengths
                    ChInputGrid.Rows.Add(New Row)      '    Downstream Distance to next Upstream Section
                    ChInputGrid.Rows.Add(New GroupRow) '  Bridge Deck
                    ChInputGrid.Rows.Add(New Row)      '    Bridge Deck Width
                    ChInputGrid.Rows.Add(New Row)      '    High Chord
                    ChInputGrid.Rows.Add(New Row)      '    Low Chord
                    ChInputGrid.Rows.Add(New GroupRow) '  Abutments
                    ChInputGrid.Rows.Add(New Row)      '    LOB Abut Station
                    ChInputGrid.Rows.Add(New Row)      '    ROB Abut Station
                    ChInputGrid.Rows.Add(New Row)      '    Abutment Slope
                    ChInputGrid.Rows.Add(New GroupRow) '  Bridge Piers

                    ' Adds 2 × MaxPiers rows from index 13, alternating pier station and pier
                    ' width. With MaxPiers = 4 these are rows 13–20, which puts the scour caption
                    ' at 21, D50 at 22 and nose shape at 23, the fixed indices used below.
                    For X = 1 To MaxPiers
                        ChInputGrid.Rows.Add(New Row)  '    Pier Center Station
                        ChInputGrid.Rows.Add(New Row)  '    Pier Width
                    Next X

                    ChInputGrid.Rows.Add(New GroupRow) '  Scour (optional)
                    ChInputGrid.Rows.Add(New Row)      '    Bed Material D50
                    ChInputGrid.Rows.Add(New Row)      '    Pier Nose Shape

                    With ChInputGrid
                        .Columns(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Left
                        .Columns(0).IsReadOnly = False
                        .RowHeaders(0, 0) = "River Station (" & UnitFeet & ") "
                        .RowHeaders(1, 0) = "Name "
                        .RowHeaders(3, 0) = "Downstream Dist. (" & UnitFeet & ") "
                        .RowHeaders(5, 0) = "Deck Width (" & UnitFeet & ") "
                        .RowHeaders(6, 0) = "High Chord Elev (" & UnitFeet & ") "
                        .RowHeaders(7, 0) = "Low Chord Elev (" & UnitFeet & ") "

                        .RowHeaders(9, 0) = "Station Left (" & UnitFeet & ") "
                        .RowHeaders(10, 0) = "Station Right (" & UnitFeet & ") "
                        .RowHeaders(11, 0) = "Slope (H:1)"

                        ' X steps 0, 2, 4, … up to MaxPiers + 2. With MaxPiers = 4 it takes 0, 2,
                        ' 4 and 6, labelling the pairs (13,14), (15,16), (17,18) and (19,20), one
                        ' pair per pier.
                        For X = 0 To MaxPiers + 2 Step 2
                            .RowHeaders(X + 13, 0) = "Station (" & UnitFeet & ") "
                            .RowHeaders(X + 14, 0) = "Pier Width (" & UnitFeet & ") "
                        Next X

                        ' With MaxPiers = 4, X takes 2 and 6, so rows 15–16 and 19–20 are shaded.
                        ' Every second pier's pair is tinted, which sets adjacent piers apart.
                        For X = 2 To MaxPiers + 2 Step 4
                            .Rows(X + 13).Background = System.Windows.Media.Brushes.WhiteSmoke
                            .Rows(X + 14).Background = System.Windows.Media.Brushes.WhiteSmoke
                        Next X

                        ' D50 is the one size on this sheet labelled in UnitInch rather than
                        ' UnitFeet.
                        .RowHeaders(22, 0) = "Bed Material, D50 (" & UnitInch & ") "
                        .RowHeaders(23, 0) = "Pier Nose Shape "

                    End With


                    ' Same caption pattern as the channel layout: text in the data column, row
                    ' read-only.
                    ChInputGrid(2, 0) = "Reach Length"
                    ChInputGrid.Rows(2).IsReadOnly = True
                    ChInputGrid(4, 0) = "Bridge Deck"
                    ChInputGrid.Rows(4).IsReadOnly = True
                    ChInputGrid(8, 0) = "Abutments"
                    ChInputGrid.Rows(8).IsReadOnly = True
                    ChInputGrid(12, 0) = "Bridge Piers"
                    ChInputGrid.Rows(12).IsReadOnly = True
                    ChInputGrid(21, 0) = "Scour (optional)"
                    ChInputGrid.Rows(21).IsReadOnly = True

                    ' The pier-nose ComboBox fills cell (23,0). Its items give index 0 = Rounded,
                    ' 1 = Square, 2 = Triangular.
                    ScourPierShape = New ComboBox
                    ScourPierShape.Margin = New Thickness(-2, 1.5, -2, 1.5)
                    ScourPierShape.Padding = New Thickness(5, 2, 0, 0)
                    ScourPierShape.IsTabStop = False
                    ScourPierShape.Background = ChInputGrid.Background
                    ScourPierShape.Items.Add("Rounded")
                    ScourPierShape.Items.Add("Square")
                    ScourPierShape.Items.Add("Triangular")
                    ScourPierShape.SelectedIndex = 0
                    ChInputGrid(23, 0) = ScourPierShape
                    ChInputGrid.Rows(23).IsReadOnly = True

                    ' Abutment shape for abutment scour, in ScourAbutShp order.
                    ChInputGrid.Rows.Add(New Row)      '    Abutment Shape
                    ' This row is appended after the scour rows, so it lands at index 24 directly
                    ' after the nose-shape row at 23. Its label is set here because the With block
                    ' above had no row 24 yet.
                    ChInputGrid.RowHeaders(24, 0) = "Abutment Shape "
                    ScourAbutShape = New ComboBox
                    ScourAbutShape.Margin = New Thickness(-2, 1.5, -2, 1.5)
                    ScourAbutShape.Padding = New Thickness(5, 2, 0, 0)
                    ScourAbutShape.IsTabStop = False
                    ScourAbutShape.Background = ChInputGrid.Background
                    ScourAbutShape.Items.Add("Vertical Wall")
                    ScourAbutShape.Items.Add("Vertical Wall with Wing Walls")
                    ScourAbutShape.Items.Add("Spill-through")
                    ' Index 0 (Vertical Wall) is the default; the item order here is the order the
                    ' existing comment refers to.
                    ScourAbutShape.SelectedIndex = 0
                    ChInputGrid(24, 0) = ScourAbutShape
                    ChInputGrid.Rows(24).IsReadOnly = True

                    ' The star width is reapplied for this layout, since the columns keep no
                    ' setting from the branch that ran before.
                    ChInputGrid.Columns(ChInputGrid.Columns.Count - 1).MinWidth = 1
                    ChInputGrid.Columns(ChInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

                    ' Runs after the abutment row exists, so all 25 bridge rows with this pier
                    ' count are in place before the update.
                    UpdateBridgeInputGrid()
                    ChInputGrid.Select(1, 0)
                Case "Culvert"
                    ' The culvert layout has 17 rows, indices 0–16, with captions at 2, 4 and 7.
                    ' It installs MyCellFactory like the channel layout.
                    ChInputGrid.CellFactory = New MyCellFactory
                    ChInputLabel.Content = "Culvert Section Input"
                    ChInputGrid.Rows.Add(New Row)      '  River Station
                    ChInputGrid.Rows.Add(New Row)      '  Name
                    ChInputGrid.Rows.Add(New GroupRow) '  Reach Lengths
                    ChInputGrid.Rows.Add(New Row)      '    Downstream Distance to next Upstream Section
                    ChInputGrid.Rows.Add(New GroupRow) '  Embankment
                    ChInputGrid.Rows.Add(New Row)      '    Embankment Barrel Length
                    ChInputGrid.Rows.Add(New Row)      '    Top of Embankment Elevation
                    ChInputGrid.Rows.Add(New GroupRow) '  Culvert
                    ChInputGrid.Rows.Add(New Row)      '     Culvert Shape
                    ChInputGrid.Rows.Add(New Row)      '     Inlet Configuration
                    ChInputGrid.Rows.Add(New Row)      '     Material
                    ChInputGrid.Rows.Add(New Row)      '     Culvert Rise
                    ChInputGrid.Rows.Add(New Row)      '     Culvert Span
                    ChInputGrid.Rows.Add(New Row)      '     Invert Elevation Dn
                    ChInputGrid.Rows.Add(New Row)      '     Invert Elevation Up
                    ChInputGrid.Rows.Add(New Row)      '     Number of Barrels
                    ChInputGrid.Rows.Add(New Row)      '     Centerline Station Ratio

                    With ChInputGrid
                        .Columns(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Left
                        .Columns(0).IsReadOnly = False
                        .RowHeaders(0, 0) = "River Station (" & UnitFeet & ") "
                        .RowHeaders(1, 0) = "Name "
                        .RowHeaders(3, 0) = "Downstream Dist. (" & UnitFeet & ") "
                        .RowHeaders(5, 0) = "Barrel Length (" & UnitFeet & ") "
                        .RowHeaders(6, 0) = "Top Elev (" & UnitFeet & ") "

                        .RowHeaders(8, 0) = "Shape "
                        .RowHeaders(9, 0) = "Inlet Configuration "
                        .RowHeaders(10, 0) = "Material "
                        .RowHeaders(11, 0) = "Rise (" & UnitFeet & ") "
                        .RowHeaders(12, 0) = "Span (" & UnitFeet & ") "
                        .RowHeaders(13, 0) = "Invert Elev Dn (" & UnitFeet & ") "
                        .RowHeaders(14, 0) = "Invert Elev Up (" & UnitFeet & ") "
                        .RowHeaders(15, 0) = "No. Barrels "
                        .RowHeaders(16, 0) = "Centerline Sta (" & UnitFeet & ") "
                    End With

                    ChInputGrid(2, 0) = "Reach Length"
                    ChInputGrid.Rows(2).IsReadOnly = True
                    ChInputGrid(4, 0) = "Embankment"
                    ChInputGrid.Rows(4).IsReadOnly = True
                    ChInputGrid(7, 0) = "Culvert"
                    ChInputGrid.Rows(7).IsReadOnly = True

                    ' The three culvert ComboBoxes go in rows 8, 9 and 10. Each defaults to index
                    ' 0, and each row is read-only to the grid so choices come from the combo.
                    CulvShape = New ComboBox
                    CulvShape.Margin = New Thickness(-2, 1.5, -2, 1.5)
                    CulvShape.Padding = New Thickness(5, 2, 0, 0)
                    CulvShape.IsTabStop = False
                    CulvShape.Background = ChInputGrid.Background
                    CulvShape.Items.Add("Circular")
                    CulvShape.Items.Add("Rectangular")
                    CulvShape.Items.Add("Arch")
                    CulvShape.Items.Add("Arch - Open Bottom")
                    CulvShape.SelectedIndex = 0
                    ChInputGrid(8, 0) = CulvShape
                    ChInputGrid.Rows(8).IsReadOnly = True

                    CulvInlet = New ComboBox
                    CulvInlet.Margin = New Thickness(-2, 1.5, -2, 1.5)
                    CulvInlet.Padding = New Thickness(5, 2, 0, 0)
                    CulvInlet.IsTabStop = False
                    CulvInlet.Background = ChInputGrid.Background
                    CulvInlet.Items.Add("Projecting")
                    CulvInlet.Items.Add("Square Edge")
                    CulvInlet.Items.Add("Mitered")
                    CulvInlet.Items.Add("Beveled Edge")
                    CulvInlet.SelectedIndex = 0
                    ChInputGrid(9, 0) = CulvInlet
                    ChInputGrid.Rows(9).IsReadOnly = True

                    ' CulvNv lists six materials, so its SelectedIndex runs 0–5 in the order
                    ' added, with Concrete as the default.
                    CulvNv = New ComboBox
                    CulvNv.Margin = New Thickness(-2, 1.5, -2, 1.5)
                    CulvNv.Padding = New Thickness(5, 2, 0, 0)
                    CulvNv.IsTabStop = False
                    CulvNv.Background = ChInputGrid.Background
                    CulvNv.Items.Add("Concrete")
                    CulvNv.Items.Add("Corrugated Steel")
                    CulvNv.Items.Add("Corrugated Aluminum")
                    CulvNv.Items.Add("PVC")
                    CulvNv.Items.Add("HDPE Pipe")
                    CulvNv.Items.Add("Corrugated PE")
                    CulvNv.SelectedIndex = 0
                    ChInputGrid(10, 0) = CulvNv
                    ChInputGrid.Rows(10).IsReadOnly = True

                    ChInputGrid.Columns(ChInputGrid.Columns.Count - 1).MinWidth = 1
                    ChInputGrid.Columns(ChInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

                    ' Called after the three ComboBoxes are placed; the cursor then goes to the
                    ' Name row as in the other layouts.
                    UpdateCulvInputGrid()
                    ChInputGrid.Select(1, 0)

                Case "Weir"
                    ChInputLabel.Content = "Inline Weir Input"
                    ' The weir layout is the smallest, with 7 rows, indices 0–6, and captions at 2
                    ' and 4. It has no ComboBoxes and sets no CellFactory.
                    ChInputGrid.Rows.Add(New Row)      '  River Station
                    ChInputGrid.Rows.Add(New Row)      '  Name
                    ChInputGrid.Rows.Add(New GroupRow) '  Reach Lengths
                    ChInputGrid.Rows.Add(New Row)      '    Downstream Distance to next Upstream Section
                    ChInputGrid.Rows.Add(New GroupRow) '  Weir Structure
                    ChInputGrid.Rows.Add(New Row)      '    Weir Width
                    ChInputGrid.Rows.Add(New Row)      '    Crest Elevation

                    With ChInputGrid
                        .Columns(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Left
                        .Columns(0).IsReadOnly = False
                        .RowHeaders(0, 0) = "River Station (" & UnitFeet & ") "
                        .RowHeaders(1, 0) = "Name "
                        .RowHeaders(3, 0) = "Downstream Dist. (" & UnitFeet & ") "
                        .RowHeaders(5, 0) = "Weir Width (" & UnitFeet & ") "
                        .RowHeaders(6, 0) = "Crest Elev (" & UnitFeet & ") "
                    End With

                    ' Only two caption rows exist here, so every other row from 0 to 6 stays
                    ' editable.
                    ChInputGrid(2, 0) = "Reach Length"
                    ChInputGrid.Rows(2).IsReadOnly = True
                    ChInputGrid(4, 0) = "Weir Structure"
                    ChInputGrid.Rows(4).IsReadOnly = True

                    ChInputGrid.Columns(ChInputGrid.Columns.Count - 1).MinWidth = 1
                    ChInputGrid.Columns(ChInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

                    ' As in the other branches, this update follows the layout. After End Select,
                    ' SetupQuickResultsGrid runs for whichever branch was taken.
                    UpdateWeirInputGrid()
                    ChInputGrid.Select(1, 0)

            End Select

            '--Setup quick results table --
            SetupQuickResultsGrid()

        End If

    End Sub

End Class
