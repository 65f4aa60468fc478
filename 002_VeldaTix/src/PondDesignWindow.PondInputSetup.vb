' Rebuilds the one-column pond input grid each time it is called. Fixed header styling is applied,
' all rows are cleared, and StorageIndex then picks one of four layouts (contours, trapezoid,
' underground chambers, user-defined storage), each with its own labelled rows. Each layout reads
' per-record arrays indexed by Rno and formats them into the value column; for voids it first
' writes a corrected default back into those arrays. Cells that offer a choice hold ComboBox
' controls kept in ShapeCombo or UndergroundDefCombo, and MyCellFactory is installed whenever such
' a combo is placed. The underground layout splits again on UGByManuf into a manufacturer-model
' form and a generic chamber form.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Windows.Media
Imports C1.WPF.FlexGrid
Imports C1.WPF

Partial Public Class PondDesignWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Everything the grid shows is rebuilt from the stored arrays, so it can be called again after
    ''' StorageIndex, Rno or UGByManuf change to switch layouts. Any StorageIndex outside 0 to 3
    ''' matches no case below and leaves the grid with headers but no rows.
    ''' </summary>
    Public Sub SetupPondInput()
        ' The row-header column holds the field labels, which all end in " = ". A fixed 163 width
        ' with right alignment lines each label up against its value.
        PondGrid.RowHeaders.Columns(0).Width = New GridLength(163)
        DirectCast(PondGrid.RowHeaders.Columns(0), C1.WPF.FlexGrid.RowCol). _
            HorizontalAlignment = System.Windows.HorizontalAlignment.Right
        ' This width is temporary. The last lines of the method replace it with a star width.
        PondGrid.Columns(0).Width = New GridLength(163)
        DirectCast(PondGrid.Columns(0), C1.WPF.FlexGrid.RowCol). _
            HorizontalAlignment = System.Windows.HorizontalAlignment.Center
        PondGrid.ColumnHeaders.Rows(0).Height = "25"
        DirectCast(PondGrid.ColumnHeaders.Rows(0), C1.WPF.FlexGrid.RowCol). _
            HorizontalAlignment = System.Windows.HorizontalAlignment.Center
        DirectCast(PondGrid.ColumnHeaders.Rows(0), C1.WPF.FlexGrid.RowCol).FontFamily = _
            New System.Windows.Media.FontFamily("Arial Bold")
        PondGrid.ColumnHeaders.Item(0, 0) = "Input"
        DirectCast(PondGrid.TopLeftCells.Columns(0), C1.WPF.FlexGrid.RowCol). _
            HeaderHorizontalAlignment = System.Windows.HorizontalAlignment.Right
        DirectCast(PondGrid.TopLeftCells.Columns(0), C1.WPF.FlexGrid.RowCol).HeaderFontFamily = _
            New System.Windows.Media.FontFamily("Arial Bold")
        ' Clearing first keeps rows from earlier calls from piling up. Each case then adds exactly
        ' the number of rows its labels fill.
        PondGrid.Rows.Clear()
        ' The underground layout radio button is hidden by default and shown again only in case 2.
        PondUGLayRadBut.Visibility = Windows.Visibility.Collapsed
        ' The increment and decrement buttons appear only for trapezoid (1) and underground (2).
        ' For any other index neither branch runs, and the buttons keep their previous visibility.
        Select Case StorageIndex
            Case 0, 3
                ButIncPond.Visibility = Windows.Visibility.Collapsed
                ButDecPond.Visibility = Windows.Visibility.Collapsed
            Case 1, 2
                ButIncPond.Visibility = Windows.Visibility.Visible
                ButDecPond.Visibility = Windows.Visibility.Visible
        End Select
        Select Case StorageIndex
            Case 0 'Contours
                ' The Do...Loop Until adds one row per pass and sizes row X - 1. X goes 1,2,3,4
                ' and stops when it reaches 5, so four rows (indexes 0 to 3) are created, one for
                ' each label below. The same pattern with 7, 15, 14 and 2 is used in the other
                ' cases.
                X = 1
                Do
                    PondGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
                    PondGrid.Rows(X - 1).Height = "24"
                    X = X + 1
                Loop Until X = 4 + 1
                With PondGrid
                    .TopLeftCells.Item(0, 0) = "User-Defined Contours "
                    DirectCast(.Columns(0), C1.WPF.FlexGrid.RowCol). _
                        HorizontalAlignment = System.Windows.HorizontalAlignment.Center
                    DirectCast(.Columns(0), C1.WPF.FlexGrid.RowCol).IsReadOnly = False
                    .RowHeaders.Item(0, 0) = "Storage Type = "
                    .RowHeaders.Item(1, 0) = "Bottom Elevation " & UnitFeet & " = "
                    .RowHeaders.Item(2, 0) = "Voids (%) = "
                    .RowHeaders.Item(3, 0) = "Volume Calc = "
                End With
                ShapeCombo = New ComboBox
                ShapeCombo.Margin = New System.Windows.Thickness(-4, 1, -4, 1)
                ShapeCombo.Items.Add("Conic")
                ShapeCombo.Items.Add("Ave End Area")
                ToolTipService.SetToolTip(ShapeCombo, "ToolTip")
                ' The combo object itself is stored as the cell value. The factory set on the next
                ' line is what lets the cell present it.
                PondGrid.Item(3, 0) = ShapeCombo
                PondGrid.CellFactory = New MyCellFactory 'Allows a special editor to occur
                PondGrid.Item(0, 0) = "Contours"
                ' If a pond top is known but no contour bottom has been stored, the top is shown
                ' as the starting bottom. For example, top 102.5 with CBtmElev 0 shows 102.5. The
                ' array keeps its 0 until the value is saved elsewhere.
                If CurrentTopOfPond(Rno) > 0 And CBtmElev(Rno) = 0 Then
                    PondGrid.Item(1, 0) = Format(CurrentTopOfPond(Rno), UnitFormat)
                Else
                    PondGrid.Item(1, 0) = Format(CBtmElev(Rno), UnitFormat)
                End If
                ' Out-of-range voids are reset to 100 and written back into the array, so calling
                ' this method changes stored data. For example, 0 and 150 both become 100, while
                ' 35 is kept.
                If CVoids(Rno) <= 0 Or CVoids(Rno) > 100 Then CVoids(Rno) = 100
                PondGrid.Item(2, 0) = Format(CVoids(Rno), UnitFormat)
                ' For a String, = Nothing is true for both Nothing and "". An unset or empty
                ' method therefore defaults to "Conic".
                If CVolumeBy(Rno) = Nothing Then CVolumeBy(Rno) = "Conic"
                ' Only the exact text "Conic" selects the first item. Any other stored value,
                ' including unexpected text, selects "Ave End Area".
                Select Case CVolumeBy(Rno)
                    Case "Conic"
                        ShapeCombo.SelectedIndex = 0
                    Case Else
                        ShapeCombo.SelectedIndex = 1
                End Select
                PondGrid.Focus()
                ' Row 1 is selected because row 0 only labels the storage type. The user starts on
                ' the first editable value.
                PondGrid.Select(1, 0, True)
            Case 1 'Trapezoid
                ' No cell in this layout holds a combo, so the custom factory from an earlier
                ' layout is removed.
                PondGrid.CellFactory = Nothing
                X = 1
                Do
                    PondGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
                    PondGrid.Rows(X - 1).Height = "24"
                    X = X + 1
                Loop Until X = 7 + 1
                With PondGrid
                    .TopLeftCells.Item(0, 0) = "Trapezoid "
                    DirectCast(.Columns(0), C1.WPF.FlexGrid.RowCol). _
                        HorizontalAlignment = System.Windows.HorizontalAlignment.Center
                    DirectCast(.Columns(0), C1.WPF.FlexGrid.RowCol).IsReadOnly = False
                    .RowHeaders.Item(0, 0) = "Storage Type = "
                    .RowHeaders.Item(1, 0) = "Bottom Elevation " & UnitFeet & " = "
                    .RowHeaders.Item(2, 0) = "Bottom Length " & UnitFeet & " = "
                    .RowHeaders.Item(3, 0) = "Bottom Width " & UnitFeet & " = "
                    .RowHeaders.Item(4, 0) = "Side Slope, H:1 = "
                    .RowHeaders.Item(5, 0) = "Total Depth " & UnitFeet & " = "
                    .RowHeaders.Item(6, 0) = "Voids (%) = "
                End With
                PondGrid.Item(0, 0) = "Trapezoid"
                ' This uses the same fallback as the contours case, but tested against BtmBtmElev.
                If CurrentTopOfPond(Rno) > 0 And BtmBtmElev(Rno) = 0 Then
                    PondGrid.Item(1, 0) = Format(CurrentTopOfPond(Rno), UnitFormat)
                Else
                    PondGrid.Item(1, 0) = Format(BtmBtmElev(Rno), UnitFormat)
                End If
                PondGrid.Item(2, 0) = Format(BtmLength(Rno), UnitFormat)
                PondGrid.Item(3, 0) = Format(BtmWidth(Rno), UnitFormat)
                ' Side slope always uses two decimals, whatever the unit format, because it is a
                ' ratio rather than a length.
                PondGrid.Item(4, 0) = Format(BtmSS(Rno), "0.00")
                PondGrid.Item(5, 0) = Format(BtmDepth(Rno), UnitFormat)
                ' Trapezoid voids default to 100, unlike the 40 used for underground storage. The
                ' corrected value is written back to BtmVoids.
                If BtmVoids(Rno) <= 0 Or BtmVoids(Rno) > 100 Then BtmVoids(Rno) = 100
                PondGrid.Item(6, 0) = Format(BtmVoids(Rno), "0")
                PondGrid.Select(1, 0, True) 'Set focus to first value column
            Case 2 'Underground Storage
                PondUGLayRadBut.Visibility = Windows.Visibility.Visible
                PondGrid.CellFactory = Nothing
                ' Manufacturer mode uses 15 rows describing a catalogue chamber. Generic mode
                ' below uses 14 rows describing the chamber geometry directly.
                If UGByManuf(Rno) = True Then
                    X = 1
                    Do
                        PondGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
                        PondGrid.Rows(X - 1).Height = "24"
                        X = X + 1
                    Loop Until X = 15 + 1
                    With PondGrid
                        .TopLeftCells.Item(0, 0) = "Underground Storage "
                        DirectCast(.Columns(0), C1.WPF.FlexGrid.RowCol). _
                            HorizontalAlignment = System.Windows.HorizontalAlignment.Center
                        DirectCast(.Columns(0), C1.WPF.FlexGrid.RowCol).IsReadOnly = False
                        .RowHeaders.Item(0, 0) = "Chamber Definition = "
                        .RowHeaders.Item(1, 0) = "Model = "
                        .RowHeaders.Item(2, 0) = "Height (" & UnitIn & ") = "
                        .RowHeaders.Item(3, 0) = "Width (" & UnitIn & ") = "
                        .RowHeaders.Item(4, 0) = "Installed Length (" & UnitFeet & ") = "
                        .RowHeaders.Item(5, 0) = "Total No. Chambers "
                        .RowHeaders.Item(6, 0) = "Chamber Storage (" & UnitVol & ") = "
                        .RowHeaders.Item(7, 0) = "Number of Rows = "
                        .RowHeaders.Item(8, 0) = "Space Between Rows (" & UnitIn & ") = "
                        .RowHeaders.Item(9, 0) = "Stone Above (" & UnitIn & ") = "
                        .RowHeaders.Item(10, 0) = "Stone Below (" & UnitIn & ") = "
                        .RowHeaders.Item(11, 0) = "Stone Sides (" & UnitIn & ") = "
                        .RowHeaders.Item(12, 0) = "Stone Ends (" & UnitIn & ") = "
                        .RowHeaders.Item(13, 0) = "Voids (%) = "
                        .RowHeaders.Item(14, 0) = "Bottom Elevation (" & UnitFeet & ") = "
                    End With
                    PondGrid.CellFactory = New MyCellFactory 'Allows a special editor to occur
                    UndergroundDefCombo = New ComboBox
                    UndergroundDefCombo.Margin = New System.Windows.Thickness(-4, 1, -4, 1)
                    UndergroundDefCombo.Items.Add("Generic")
                    UndergroundDefCombo.Items.Add("By Manufacturer")
                    ToolTipService.SetToolTip(UndergroundDefCombo, "How do you want to add your chamber data?")
                    PondGrid.Item(0, 0) = UndergroundDefCombo
                    ' Index 1 is "By Manufacturer", which matches the branch taken. The generic
                    ' branch sets 0.
                    UndergroundDefCombo.SelectedIndex = 1
                    ' Rows 0, 2, 3, 4 and 6 (definition, height, width, installed length, chamber
                    ' storage) are locked. In this mode the user edits the model, counts, spacing,
                    ' stone, voids and elevation, but not these values.
                    DirectCast(PondGrid.Rows(0), C1.WPF.FlexGrid.RowCol).IsReadOnly = True
                    DirectCast(PondGrid.Rows(2), C1.WPF.FlexGrid.RowCol).IsReadOnly = True
                    DirectCast(PondGrid.Rows(3), C1.WPF.FlexGrid.RowCol).IsReadOnly = True
                    DirectCast(PondGrid.Rows(4), C1.WPF.FlexGrid.RowCol).IsReadOnly = True
                    DirectCast(PondGrid.Rows(6), C1.WPF.FlexGrid.RowCol).IsReadOnly = True
                    ShapeCombo = New ComboBox
                    ShapeCombo.Margin = New System.Windows.Thickness(-4, 1, -4, 1)
                    ' Item positions are significant: SelectedIndex is set straight from
                    ' UGModel(Rno) below. Index 0 is the "Please Choose..." prompt, so inserting
                    ' or reordering items would change which model every stored record points to.
                    ShapeCombo.Items.Add("Please Choose...")
                    ' Convert.ToChar takes a Unicode code point, while Chr maps through the system
                    ' ANSI code page. Code points are used here so the glyphs do not depend on it.
                    ShapeCombo.Items.Add("Cultec Contractor" & Convert.ToChar(174) & " 100HD")
                    ShapeCombo.Items.Add("Cultec Recharger" & Convert.ToChar(174) & " 150XLHD")
                    ShapeCombo.Items.Add("Cultec Recharger" & Convert.ToChar(174) & " 280HD")
                    ShapeCombo.Items.Add("Cultec Recharger" & Convert.ToChar(174) & " 330XLHD")
                    ShapeCombo.Items.Add("Cultec Recharger" & Convert.ToChar(174) & " 902HD")
                    ShapeCombo.Items.Add("StormKeeper" & Convert.ToChar(8482) & " SK75")
                    ShapeCombo.Items.Add("StormKeeper" & Convert.ToChar(8482) & " SK180")
                    ShapeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " SC-160LP")
                    ShapeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " SC-310" & Convert.ToChar(8482))
                    ShapeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " SC-740" & Convert.ToChar(8482))
                    ShapeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " SC-780" & Convert.ToChar(8482))
                    ShapeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " MC-3500" & Convert.ToChar(8482))
                    ShapeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " MC-4500" & Convert.ToChar(8482))
                    ShapeCombo.Items.Add("Triton S-29")
                    ShapeCombo.Items.Add("Triton S-22")
                    ShapeCombo.Items.Add("Triton C-10")
                    ShapeCombo.Items.Add("Triton M-6")
                    ShapeCombo.Items.Add("Prinsco HydroStor" & Convert.ToChar(8482) & " HS75")
                    ShapeCombo.Items.Add("Prinsco HydroStor" & Convert.ToChar(8482) & " HS180")
                    ShapeCombo.Items.Add("StormChamber" & Convert.ToChar(174) & " SC-34")
                    ShapeCombo.Items.Add("StormChamber" & Convert.ToChar(174) & " SC-44")
                    ShapeCombo.Items.Add("Contech ChamberMaxx" & Convert.ToChar(174))
                    ShapeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " ST-18")
                    ShapeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " ST-24")
                    ShapeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " ST-30")
                    ShapeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " ST-33")
                    ShapeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " ST-36")
                    ShapeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " 42 Stacked")
                    ShapeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " 48 Stacked")
                    ShapeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " 54 Stacked")
                    ShapeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " 60 Stacked")
                    ShapeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " 66 Stacked")
                    ShapeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " 72 Stacked")
                    ToolTipService.SetToolTip(ShapeCombo, "Select Chamber Model")
                    PondGrid.Item(1, 0) = ShapeCombo
                    ' Manufacturer chambers are always treated as arch-shaped. This overwrites any
                    ' shape stored for the record.
                    UGShape(Rno) = "Arch"
                    ' The stored model number is both the combo position and the argument passed
                    ' to GetChamberSpecs.
                    ShapeCombo.SelectedIndex = UGModel(Rno)
                    GetChamberSpecs(UGModel(Rno))
                    PondGrid.Item(2, 0) = Format(UGRise(Rno), "0.#")
                    PondGrid.Item(3, 0) = Format(UGSpan(Rno), "0.#")
                    PondGrid.Item(4, 0) = Format(UGLength(Rno), UnitFormat)
                    PondGrid.Item(5, 0) = Format(Nb(Rno), "0.##")
                    ' Total storage is the chamber count times the storage per chamber. For
                    ' example, Nb 10 with UGChStor 45.9 shows 459. FormatVol receives the same
                    ' product, so the format can depend on the size of the total.
                    PondGrid.Item(6, 0) = Format(Nb(Rno) * UGChStor(Rno), FormatVol(Nb(Rno) * UGChStor(Rno)))
                    PondGrid.Item(7, 0) = Format(UGRows(Rno), "0")
                    PondGrid.Item(8, 0) = Format(UGSpacing(Rno), "0.##")
                    PondGrid.Item(9, 0) = Format(UGAbove(Rno), "0.##")
                    PondGrid.Item(10, 0) = Format(UGBelow(Rno), "0.##")
                    PondGrid.Item(11, 0) = Format(UGSides(Rno), "0.##")
                    PondGrid.Item(12, 0) = Format(UGEnds(Rno), "0.##")
                    ' Underground voids default to 40 when they are zero, negative or above 100.
                    ' The value is written back to UGVoids.
                    If UGVoids(Rno) <= 0 Or UGVoids(Rno) > 100 Then UGVoids(Rno) = 40
                    PondGrid.Item(13, 0) = Format(UGVoids(Rno), UnitFormat)
                    PondGrid.Item(14, 0) = Format(UGEncElev(Rno), UnitFormat)
                    PondGrid.Select(1, 0, True)
                Else
                    ' The generic form loops to 14 + 1, creating rows 0 to 13.
                    X = 1
                    Do
                        PondGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
                        PondGrid.Rows(X - 1).Height = "24"
                        X = X + 1
                    Loop Until X = 14 + 1
                    With PondGrid
                        .TopLeftCells.Item(0, 0) = "Underground Storage "
                        DirectCast(.Columns(0), C1.WPF.FlexGrid.RowCol). _
                            HorizontalAlignment = System.Windows.HorizontalAlignment.Center
                        DirectCast(.Columns(0), C1.WPF.FlexGrid.RowCol).IsReadOnly = False
                        .RowHeaders.Item(0, 0) = "Chamber Definition = "
                        .RowHeaders.Item(1, 0) = "Invert Elev Down " & UnitFeet & " = "
                        .RowHeaders.Item(2, 0) = "Chamber Rise " & UnitFeet & " = "
                        .RowHeaders.Item(3, 0) = "Chamber Shape = "
                        .RowHeaders.Item(4, 0) = "Chamber Span " & UnitFeet & " = "
                        .RowHeaders.Item(5, 0) = "Barrel Length " & UnitFeet & " = "
                        .RowHeaders.Item(6, 0) = "No. Barrels = "
                        .RowHeaders.Item(7, 0) = "Barrel Slope (%) = "
                        .RowHeaders.Item(8, 0) = "Headers = "
                        .RowHeaders.Item(9, 0) = "Stone Encasement = "
                        .RowHeaders.Item(10, 0) = "Bottom Elevation " & UnitFeet & " = "
                        .RowHeaders.Item(11, 0) = "Width per Chamber " & UnitFeet & " = "
                        .RowHeaders.Item(12, 0) = "Depth " & UnitFeet & " = "
                        .RowHeaders.Item(13, 0) = "Voids (%) = "
                    End With
                    PondGrid.CellFactory = New MyCellFactory
                    PondGrid.Item(1, 0) = Format(UGInv(Rno), UnitFormat)

                    PondGrid.Item(2, 0) = Format(UGRise(Rno), UnitFormat)
                    UndergroundDefCombo = New ComboBox
                    UndergroundDefCombo.Margin = New System.Windows.Thickness(-4, 1, -4, 1)
                    UndergroundDefCombo.Items.Add("Generic")
                    UndergroundDefCombo.Items.Add("By Manufacturer")
                    ToolTipService.SetToolTip(UndergroundDefCombo, "How do you want to add your chamber data?")
                    PondGrid.Item(0, 0) = UndergroundDefCombo
                    UndergroundDefCombo.SelectedIndex = 0
                    ' Row 0 holds the definition combo and is locked in both underground forms.
                    DirectCast(PondGrid.Rows(0), C1.WPF.FlexGrid.RowCol).IsReadOnly = True
                    ShapeCombo = New ComboBox
                    ShapeCombo.Margin = New System.Windows.Thickness(-4, 1, -4, 1)
                    ShapeCombo.Items.Add("Arch")
                    ShapeCombo.Items.Add("Circular")
                    ShapeCombo.Items.Add("Box")
                    ToolTipService.SetToolTip(ShapeCombo, "Select Chamber Shape")
                    PondGrid.Item(3, 0) = ShapeCombo
                    ' An unset or empty shape becomes "Arch". A stored shape that matches none of
                    ' the three names leaves the combo with no selection.
                    If UGShape(Rno) = Nothing Then UGShape(Rno) = "Arch"
                    Select Case UGShape(Rno)
                        Case "Arch"
                            ShapeCombo.SelectedIndex = 0
                        Case "Circular"
                            ShapeCombo.SelectedIndex = 1
                        Case "Box"
                            ShapeCombo.SelectedIndex = 2
                    End Select
                    PondGrid.Item(4, 0) = Format(UGSpan(Rno), UnitFormat)
                    PondGrid.Item(5, 0) = Format(UGLength(Rno), UnitFormat)
                    PondGrid.Item(6, 0) = Format(Nb(Rno), UnitFormat)
                    PondGrid.Item(7, 0) = Format(UGSlope(Rno), UnitFormat)
                    ' Headers and stone encasement are placed as stored, without Format, unlike
                    ' the numeric rows around them.
                    PondGrid.Item(8, 0) = Header(Rno)
                    PondGrid.Item(9, 0) = UGEncasement(Rno)
                    PondGrid.Item(10, 0) = Format(UGEncElev(Rno), UnitFormat)
                    PondGrid.Item(11, 0) = Format(UGEncWidth(Rno), UnitFormat)
                    PondGrid.Item(12, 0) = Format(UGEncHt(Rno), UnitFormat)
                    If UGVoids(Rno) <= 0 Or UGVoids(Rno) > 100 Then UGVoids(Rno) = 40
                    PondGrid.Item(13, 0) = Format(UGVoids(Rno), UnitFormat)
                    PondGrid.Select(1, 0, True)
                End If
            ' User-defined storage asks only for a bottom elevation. CellFactory is not changed
            ' here, so whatever factory was set before stays in place.
            Case 3 'User defined storage 
                X = 1
                Do
                    PondGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
                    PondGrid.Rows(X - 1).Height = "24"
                    X = X + 1
                Loop Until X = 2 + 1
                With PondGrid
                    .TopLeftCells.Item(0, 0) = "User-Defined Storage "
                    DirectCast(.Columns(0), C1.WPF.FlexGrid.RowCol). _
                        HorizontalAlignment = System.Windows.HorizontalAlignment.Center
                    DirectCast(.Columns(0), C1.WPF.FlexGrid.RowCol).IsReadOnly = False
                    .RowHeaders.Item(0, 0) = "Storage Type = "
                    .RowHeaders.Item(1, 0) = "Bottom Elevation " & UnitFeet & " = "

                End With
                PondGrid.Item(0, 0) = "Manual"
                ' This uses the same bottom-elevation fallback as the contours and trapezoid
                ' cases, but tested against MBtmElev.
                If CurrentTopOfPond(Rno) > 0 And MBtmElev(Rno) = 0 Then
                    PondGrid.Item(1, 0) = Format(CurrentTopOfPond(Rno), UnitFormat)
                Else
                    PondGrid.Item(1, 0) = Format(MBtmElev(Rno), UnitFormat)
                End If
                PondGrid.Focus()
                PondGrid.Select(1, 0, True)
        End Select
        ' All columns are auto-sized to their content first.
        PondGrid.AutoSizeColumns(0, PondGrid.Columns.Count - 1, 0)

        ' The star width set next replaces the auto-sized width, so the value column fills the
        ' space beside the 163-wide labels. MinWidth 20 keeps it from shrinking to nothing when
        ' the window is narrow.
        PondGrid.Columns(0).MinWidth = 20
        PondGrid.Columns(0).Width = New GridLength(1, GridUnitType.Star)

    End Sub


End Class
