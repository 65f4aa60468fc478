' Rebuilds the single-column input grid of the pond window for the storage kind held in
' StorageIndex, filling it from the arrays for entry Rno. SetupPondInput clears the rows and
' restyles the headers. One Select Case then adds the rows for kind 0, 1, 2 or 3, labels them with
' unit-bearing row headers and writes the formatted values, putting combo boxes in some cells.
' Buttons, radio buttons and the three contour menu items are switched on or off to match the
' kind. Out-of-range void percentages are overwritten in the arrays themselves, so the routine
' changes stored data as well as the display. It ends by sizing column 0 to fill the grid.
Imports System.Windows.Controls
Imports System.Windows.Media
Imports C1.WPF.FlexGrid
Imports System.Windows

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Every branch indexes the arrays by Rno, so Rno and StorageIndex must be set before the call.
    ''' A StorageIndex outside 0 to 3 leaves a styled grid with no rows, and the button visibility
    ''' is left as it was.
    ''' </summary>
    Public Sub SetupPondInput()

        'style rowheaders
        With PondGrid.RowHeaders
            ' Row headers and column 0 both start at 163 wide. The header text is right-aligned so
            ' the " = " endings sit against the value cells.
            .Columns(0).Width = New GridLength(163)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        PondGrid.Columns(0).Width = New GridLength(163)
        PondGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        ' Heights here and for every row below are given as the string "24", and Visual Basic
        ' converts it to the numeric Height.
        PondGrid.ColumnHeaders.Rows(0).Height = ("25")
        PondGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        PondGrid.ColumnHeaders.Rows(0).FontFamily = New FontFamily("Arial Bold")

        ' The grid is indexed as (row, column). With one value column, every value written below
        ' goes in column 0.
        PondGrid.ColumnHeaders(0, 0) = "Input"
        PondGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
        PondGrid.TopLeftCells.Columns(0).HeaderFontFamily = New FontFamily("Arial Bold")
        ' Clearing first means a repeated call starts from an empty grid. Otherwise the new rows
        ' would be appended after any existing ones, and the fixed row indices below would address
        ' the old rows.
        PondGrid.Rows.Clear()


        ' These are the defaults for the two layout radio buttons. Case 2 swaps them and case 3
        ' hides PondLayoutRadBut as well, so both end up hidden.
        PondUGLayRadBut.Visibility = Visibility.Hidden
        PondLayoutRadBut.Visibility = Visibility.Visible

        ' The increase and decrease pond buttons show only for kinds 1 and 2 and are hidden for 0
        ' and 3.
        Select Case StorageIndex
            Case 0, 3
                ButIncPond.Visibility = Visibility.Hidden
                ButDecPond.Visibility = Visibility.Hidden
            Case 1, 2
                ButIncPond.Visibility = Visibility.Visible
                ButDecPond.Visibility = Visibility.Visible
        End Select

        ' All three contour menu items are disabled here and re-enabled only inside cases 0 and 3,
        ' so kinds 1 and 2 always end with them off.
        MenuPasteContours.IsEnabled = False
        MenuInsertContours.IsEnabled = False
        MenuDeleteContours.IsEnabled = False

        Select Case StorageIndex

            Case 0
                MenuPasteContours.IsEnabled = True
                MenuInsertContours.IsEnabled = True
                MenuDeleteContours.IsEnabled = True

                ' This adds four rows. X runs 1 to 4 while rows are addressed 0 to 3, hence X - 1
                ' for the height.
                For X = 1 To 4
                    PondGrid.Rows.Add(New Row)
                    PondGrid.Rows(X - 1).Height = ("24")
                Next
                With PondGrid
                    .TopLeftCells(0, 0) = "User-Defined Contours "
                    .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                    .Columns(0).IsReadOnly = False

                    .RowHeaders(0, 0) = "Storage Type = "
                    .RowHeaders(1, 0) = "Bottom Elevation " & UnitFeet & " = "
                    .RowHeaders(2, 0) = "Voids (%) = "
                    .RowHeaders(3, 0) = "Volume Calc = "
                End With

                ' The volume-method combo goes into row 3. Its two items match the index chosen
                ' from CVolumeBy further down: 0 for Conic, 1 for anything else.
                OutletTypeCombo = New ComboBox
                OutletTypeCombo.Margin = New Thickness(-4, 1, -4, 1)
                OutletTypeCombo.Items.Add("Conic")
                OutletTypeCombo.Items.Add("Ave End Area")
                ToolTipService.SetToolTip(OutletTypeCombo, "ToolTip")
                PondGrid(3, 0) = OutletTypeCombo

                ' A cell factory is installed in each branch that puts a combo box into a cell.
                ' Cases 1 and 2 first set it to Nothing.
                PondGrid.CellFactory = New MyCellFactory()

                PondGrid(0, 0) = "Contours"

                ' When the pond has a top value but no stored bottom, the top is shown as the
                ' starting bottom elevation. For example, CurrentTopOfPond 105.5 with CBtmElev 0
                ' displays 105.5 in UnitFormat, while CBtmElev itself stays 0.
                If CurrentTopOfPond(Rno) > 0 And CBtmElev(Rno) = 0 Then
                    PondGrid(1, 0) = Format(CurrentTopOfPond(Rno), UnitFormat)
                Else
                    PondGrid(1, 0) = Format(CBtmElev(Rno), UnitFormat)
                End If

                ' A void percentage of zero, below zero or over 100 is written back into CVoids as
                ' 100, so the stored value changes, not just the display. Both 0 and 120 become
                ' 100, while 0.5 is kept.
                If CVoids(Rno) <= 0 Or CVoids(Rno) > 100 Then
                    CVoids(Rno) = 100
                End If
                PondGrid(2, 0) = Format(CVoids(Rno), UnitFormat)

                ' An empty method string defaults to Conic and is saved back. Any non-empty text
                ' other than Conic selects the second item, Ave End Area.
                If CVolumeBy(Rno) = vbNullString Then
                    CVolumeBy(Rno) = "Conic"
                End If

                Select Case CVolumeBy(Rno)
                    Case Is = "Conic"
                        OutletTypeCombo.SelectedIndex = 0
                    Case Else
                        OutletTypeCombo.SelectedIndex = 1
                End Select

                ' Focus and selection go to row 1, the bottom elevation cell, so typing starts
                ' there.
                PondGrid.Focus()
                PondGrid.Select(1, 0, True)

            Case 1
                ' Case 1 shows only text cells, so any factory set by an earlier call is removed
                ' before the seven trapezoid rows are built.
                PondGrid.CellFactory = Nothing

                For X = 1 To 7
                    PondGrid.Rows.Add(New Row)
                    PondGrid.Rows(X - 1).Height = ("24")
                Next

                With PondGrid
                    .TopLeftCells(0, 0) = "Trapezoid "
                    .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                    .Columns(0).IsReadOnly = False
                    .RowHeaders(0, 0) = "Storage Type = "
                    .RowHeaders(1, 0) = "Bottom Elevation " & UnitFeet & " = "
                    .RowHeaders(2, 0) = "Bottom Length " & UnitFeet & " = "
                    .RowHeaders(3, 0) = "Bottom Width " & UnitFeet & " = "
                    .RowHeaders(4, 0) = "Side Slope, H:1 = "
                    .RowHeaders(5, 0) = "Total Depth " & UnitFeet & " = "
                    .RowHeaders(6, 0) = "Voids (%) = "
                End With
                PondGrid(0, 0) = "Trapezoid"

                ' This uses the same fallback as case 0: a positive top with a zero BtmBtmElev
                ' shows the top as the bottom elevation.
                If CurrentTopOfPond(Rno) > 0 And BtmBtmElev(Rno) = 0 Then
                    PondGrid(1, 0) = Format(CurrentTopOfPond(Rno), UnitFormat)
                Else
                    PondGrid(1, 0) = Format(BtmBtmElev(Rno), UnitFormat)
                End If
                PondGrid(2, 0) = Format(BtmLength(Rno), UnitFormat)
                PondGrid(3, 0) = Format(BtmWidth(Rno), UnitFormat)
                ' Side slope always shows two decimals, so 2.5 displays as 2.50. Trapezoid voids
                ' below show as a whole number, unlike the UnitFormat used for the other rows.
                PondGrid(4, 0) = Format(BtmSS(Rno), "0.00")
                PondGrid(5, 0) = Format(BtmDepth(Rno), UnitFormat)

                ' This is the same void rule as case 0: zero, negative or above 100 is stored back
                ' in BtmVoids as 100.
                If BtmVoids(Rno) <= 0 Or BtmVoids(Rno) > 100 Then
                    BtmVoids(Rno) = 100
                End If
                PondGrid(6, 0) = Format(BtmVoids(Rno), "0")


                PondGrid.Select(1, 0, True)

            Case 2

                ' Underground storage swaps the radio buttons, showing PondUGLayRadBut in place of
                ' PondLayoutRadBut.
                PondUGLayRadBut.Visibility = Visibility.Visible
                PondLayoutRadBut.Visibility = Visibility.Hidden

                PondGrid.CellFactory = Nothing

                ' UGByManuf chooses between two layouts: 15 rows for a manufacturer model and 14
                ' rows of generic chamber geometry. Row 0 in both holds the definition combo, and
                ' its selected index (1 here, 0 in the Else branch) mirrors this flag.
                If UGByManuf(Rno) = True Then
                    For X = 1 To 15
                        PondGrid.Rows.Add(New Row)
                        PondGrid.Rows(X - 1).Height = ("24")
                    Next
                    With PondGrid
                        .TopLeftCells(0, 0) = "Underground Storage "
                        .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                        .Columns(0).IsReadOnly = False
                        .RowHeaders(0, 0) = "Chamber Definition = "
                        .RowHeaders(1, 0) = "Model = "
                        .RowHeaders(2, 0) = "Height (" & UnitIn & ") = "
                        .RowHeaders(3, 0) = "Width (" & UnitIn & ") = "
                        .RowHeaders(4, 0) = "Installed Length (" & UnitFeet & ") = "
                        .RowHeaders(5, 0) = "Total No. Chambers "
                        .RowHeaders(6, 0) = "Chamber Storage (" & UnitVol & ") = "
                        .RowHeaders(7, 0) = "Number of Rows = "
                        .RowHeaders(8, 0) = "Space Between Rows (" & UnitIn & ") = "
                        .RowHeaders(9, 0) = "Stone Above (" & UnitIn & ") = "
                        .RowHeaders(10, 0) = "Stone Below (" & UnitIn & ") = "
                        .RowHeaders(11, 0) = "Stone Sides (" & UnitIn & ") = "
                        .RowHeaders(12, 0) = "Stone Ends (" & UnitIn & ") = "
                        .RowHeaders(13, 0) = "Voids (%) = "
                        .RowHeaders(14, 0) = "Bottom Elevation (" & UnitFeet & ") = "
                    End With

                    PondGrid.CellFactory = New MyCellFactory()
                    cmbUGDef = New ComboBox
                    cmbUGDef.Margin = New Thickness(-4, 1, -4, 1)
                    cmbUGDef.Items.Add("Generic")
                    cmbUGDef.Items.Add("By Manufacturer")
                    ToolTipService.SetToolTip(cmbUGDef, "How do you want to add your chamber data?")
                    PondGrid(0, 0) = cmbUGDef
                    cmbUGDef.SelectedIndex = 1

                    With PondGrid
                        ' Rows 0, 2, 3, 4 and 6 (definition, height, width, installed length and
                        ' chamber storage) are locked. That leaves the model, chamber count, row
                        ' layout, stone depths, voids and bottom elevation editable.
                        .Rows(0).IsReadOnly = True
                        .Rows(2).IsReadOnly = True
                        .Rows(3).IsReadOnly = True
                        .Rows(4).IsReadOnly = True
                        .Rows(6).IsReadOnly = True
                    End With

                    ' OutletTypeCombo is reused here for the chamber model list. UGModel(Rno) is
                    ' applied directly as SelectedIndex, so item positions are the stored model
                    ' numbers, with item 0 as the Please Choose placeholder. Inserting or
                    ' reordering items would change which model a stored number selects.
                    OutletTypeCombo = New ComboBox
                    OutletTypeCombo.Margin = New Thickness(-4, 1, -4, 1)

                    OutletTypeCombo.Items.Add("Please Choose...")
                    OutletTypeCombo.Items.Add("Cultec Contractor" & Convert.ToChar(174) & " 100HD")
                    OutletTypeCombo.Items.Add("Cultec Recharger" & Convert.ToChar(174) & " 150XLHD")
                    OutletTypeCombo.Items.Add("Cultec Recharger" & Convert.ToChar(174) & " 280HD")
                    OutletTypeCombo.Items.Add("Cultec Recharger" & Convert.ToChar(174) & " 300HD")
                    OutletTypeCombo.Items.Add("Cultec Recharger" & Convert.ToChar(174) & " 902HD")
                    OutletTypeCombo.Items.Add("StormKeeper" & Convert.ToChar(8482) & " SK75")
                    OutletTypeCombo.Items.Add("StormKeeper" & Convert.ToChar(8482) & " SK180")
                    OutletTypeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " SC-160LP")
                    OutletTypeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " SC-310" & Convert.ToChar(8482))
                    OutletTypeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " SC-740" & Convert.ToChar(8482))
                    OutletTypeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " SC-780" & Convert.ToChar(8482))
                    OutletTypeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " MC-3500" & Convert.ToChar(8482))
                    OutletTypeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " MC-4500" & Convert.ToChar(8482))
                    OutletTypeCombo.Items.Add("Xerxes S-29B")
                    OutletTypeCombo.Items.Add("Xerxes S-22")
                    OutletTypeCombo.Items.Add("Xerxes C-10")
                    OutletTypeCombo.Items.Add("Xerxes M-6")
                    OutletTypeCombo.Items.Add("Prinsco HydroStor" & Convert.ToChar(8482) & " HS75")
                    OutletTypeCombo.Items.Add("Prinsco HydroStor" & Convert.ToChar(8482) & " HS180")
                    OutletTypeCombo.Items.Add("StormChamber" & Convert.ToChar(174) & " SC-34")
                    OutletTypeCombo.Items.Add("StormChamber" & Convert.ToChar(174) & " SC-44")
                    OutletTypeCombo.Items.Add("Contech ChamberMaxx" & Convert.ToChar(174))
                    OutletTypeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " ST-18")
                    OutletTypeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " ST-24")
                    OutletTypeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " ST-30")
                    OutletTypeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " ST-33")
                    OutletTypeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " ST-36")
                    OutletTypeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " 42 Stacked")
                    OutletTypeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " 48 Stacked")
                    OutletTypeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " 54 Stacked")
                    OutletTypeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " 60 Stacked")
                    OutletTypeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " 66 Stacked")
                    OutletTypeCombo.Items.Add("StormTank" & Convert.ToChar(174) & " 72 Stacked")
                    OutletTypeCombo.Items.Add("Cultec Recharger" & Convert.ToChar(174) & " 180HD")
                    OutletTypeCombo.Items.Add("Cultec Recharger" & Convert.ToChar(174) & " 360HD")
                    OutletTypeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " MC-7200" & Convert.ToChar(8482))
                    OutletTypeCombo.Items.Add("StormTech" & Convert.ToChar(174) & " SC-800" & Convert.ToChar(8482))


                    ToolTipService.SetToolTip(OutletTypeCombo, "Select Chamber Model")
                    PondGrid(1, 0) = OutletTypeCombo
                    ' The shape is fixed to Arch whenever a manufacturer model is used,
                    ' overwriting any shape stored for Rno.
                    UGShape(Rno) = "Arch"
                    ' The stored model index selects the combo item. GetChamberSpecs receives the
                    ' same index and runs before the dimension rows are written from the arrays.
                    OutletTypeCombo.SelectedIndex = UGModel(Rno)
                    GetChamberSpecs(UGModel(Rno))


                    ' Height and width show at most one decimal, so 18.4 stays 18.4 and 18.0 shows
                    ' as 18.
                    PondGrid(2, 0) = Format(UGRise(Rno), "0.#")

                    PondGrid(3, 0) = Format(UGSpan(Rno), "0.#")
                    PondGrid(4, 0) = Format(UGLength(Rno), UnitFormat)
                    PondGrid(5, 0) = Format(Nb(Rno), "0.##")
                    ' Chamber storage is Nb times UGChStor; for example, 10 and 50 give 500.
                    ' FormatVol is passed that same product, and its result is used as the format
                    ' string.
                    PondGrid(6, 0) = Format(Nb(Rno) * UGChStor(Rno), FormatVol(Nb(Rno) * UGChStor(Rno)))
                    PondGrid(7, 0) = Format(UGRows(Rno), "0")
                    PondGrid(8, 0) = Format(UGSpacing(Rno), "0.##")
                    PondGrid(9, 0) = Format(UGAbove(Rno), "0.##")
                    PondGrid(10, 0) = Format(UGBelow(Rno), "0.##")
                    PondGrid(11, 0) = Format(UGSides(Rno), "0.##")
                    PondGrid(12, 0) = Format(UGEnds(Rno), "0.##")

                    ' This branch accepts 0 to 100 inclusive. Only a negative value or one above
                    ' 100 is reset, to 40, and saved back in UGVoids.
                    If UGVoids(Rno) < 0 Or UGVoids(Rno) > 100 Then UGVoids(Rno) = 40

                    PondGrid(13, 0) = Format(UGVoids(Rno), UnitFormat)

                    PondGrid(14, 0) = Format(UGEncElev(Rno), UnitFormat)

                    PondGrid.Select(1, 0, True)
                Else
                    ' The generic layout describes the chamber by its own geometry rather than a
                    ' model, in 14 rows.
                    For X = 1 To 14
                        PondGrid.Rows.Add(New Row)
                        PondGrid.Rows(X - 1).Height = ("24")
                    Next
                    With PondGrid
                        .TopLeftCells(0, 0) = "Underground Storage "
                        .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                        .Columns(0).IsReadOnly = False
                        .RowHeaders(0, 0) = "Chamber Definition = "
                        .RowHeaders(1, 0) = "Invert Elev Down " & UnitFeet & " = "
                        .RowHeaders(2, 0) = "Chamber Rise " & UnitFeet & " = "
                        .RowHeaders(3, 0) = "Chamber Shape = "
                        .RowHeaders(4, 0) = "Chamber Span " & UnitFeet & " = "
                        .RowHeaders(5, 0) = "Barrel Length " & UnitFeet & " = "
                        .RowHeaders(6, 0) = "No. Barrels = "
                        .RowHeaders(7, 0) = "Barrel Slope (%) = "
                        .RowHeaders(8, 0) = "Headers = "
                        .RowHeaders(9, 0) = "Stone Encasement = "
                        .RowHeaders(10, 0) = "Bottom Elevation " & UnitFeet & " = "
                        .RowHeaders(11, 0) = "Width per Chamber " & UnitFeet & " = "
                        .RowHeaders(12, 0) = "Depth " & UnitFeet & " = "
                        .RowHeaders(13, 0) = "Voids (%) = "
                    End With

                    PondGrid.CellFactory = New MyCellFactory()

                    ' Invert and rise are written before the combos are created. Row 3 is then
                    ' filled with the cmbShape combo rather than a value.
                    PondGrid(1, 0) = Format(UGInv(Rno), UnitFormat)
                    PondGrid(2, 0) = Format(UGRise(Rno), UnitFormat)

                    cmbUGDef = New ComboBox
                    cmbUGDef.Margin = New Thickness(-4, 1, -4, 1)
                    cmbUGDef.Items.Add("Generic")
                    cmbUGDef.Items.Add("By Manufacturer")
                    ToolTipService.SetToolTip(cmbUGDef, "How do you want to add your chamber data?")
                    PondGrid(0, 0) = cmbUGDef
                    cmbUGDef.SelectedIndex = 0

                    ' Only the definition row is locked in the generic layout; every other row
                    ' stays editable.
                    PondGrid.Rows(0).IsReadOnly = True

                    cmbShape = New ComboBox
                    cmbShape.Margin = New Thickness(-4, 1, -4, 1)
                    cmbShape.Items.Add("Arch")
                    cmbShape.Items.Add("Circular")
                    cmbShape.Items.Add("Box")
                    ToolTipService.SetToolTip(cmbShape, "Select Chamber Shape")
                    PondGrid(3, 0) = cmbShape
                    ' An empty shape defaults to Arch and is saved back. Any other text besides
                    ' Arch, Circular or Box leaves cmbShape with no item selected.
                    If UGShape(Rno) = vbNullString Then UGShape(Rno) = "Arch"
                    Select Case UGShape(Rno) 'set combobox to be either Arch, Circular or Box

                        Case Is = "Arch"
                            cmbShape.SelectedIndex = 0
                        Case Is = "Circular"
                            cmbShape.SelectedIndex = 1
                        Case Is = "Box"
                            cmbShape.SelectedIndex = 2
                    End Select

                    PondGrid(4, 0) = Format(UGSpan(Rno), UnitFormat)
                    PondGrid(5, 0) = Format(UGLength(Rno), UnitFormat)
                    PondGrid(6, 0) = Format(Nb(Rno), UnitFormat)
                    PondGrid(7, 0) = Format(UGSlope(Rno), UnitFormat)
                    ' Header and encasement values go into the cells as stored, without a format
                    ' string.
                    PondGrid(8, 0) = Header(Rno)
                    PondGrid(9, 0) = UGEncasement(Rno)
                    PondGrid(10, 0) = Format(UGEncElev(Rno), UnitFormat)
                    PondGrid(11, 0) = Format(UGEncWidth(Rno), UnitFormat)
                    PondGrid(12, 0) = Format(UGEncHt(Rno), UnitFormat)

                    ' Here 0 counts as invalid too: zero, negative or above 100 is stored back in
                    ' UGVoids as 40.
                    If UGVoids(Rno) <= 0 Or UGVoids(Rno) > 100 Then UGVoids(Rno) = 40

                    PondGrid(13, 0) = Format(UGVoids(Rno), UnitFormat)

                    PondGrid.Select(1, 0, True)
                End If

            Case 3
                PondLayoutRadBut.Visibility = Visibility.Hidden
                ' User-defined storage needs only two rows, the type label and the bottom
                ' elevation.
                For X = 1 To 2
                    PondGrid.Rows.Add(New Row)
                    PondGrid.Rows(X - 1).Height = ("24")
                Next
                With PondGrid
                    .TopLeftCells(0, 0) = "User-Defined Storage "
                    .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                    .Columns(0).IsReadOnly = False
                    .RowHeaders(0, 0) = "Storage Type = "
                    .RowHeaders(1, 0) = "Bottom Elevation " & UnitFeet & " = "
                End With


                PondGrid(0, 0) = "Manual"
                ' This is the same fallback as cases 0 and 1: a positive top with a zero MBtmElev
                ' shows the top as the bottom elevation.
                If CurrentTopOfPond(Rno) > 0 And MBtmElev(Rno) = 0 Then
                    PondGrid(1, 0) = Format(CurrentTopOfPond(Rno), UnitFormat)
                Else
                    PondGrid(1, 0) = Format(MBtmElev(Rno), UnitFormat)
                End If

                ' Manual storage re-enables the contour menu items disabled near the top.
                MenuPasteContours.IsEnabled = True
                MenuInsertContours.IsEnabled = True
                MenuDeleteContours.IsEnabled = True

                PondGrid.Focus()
                PondGrid.Select(1, 0, True)

        End Select
        ' Columns are auto-sized first. Column 0 then gets a minimum of 20 and a star width, so it
        ' stretches over the grid's remaining space instead of keeping the auto-sized width or the
        ' 163 set at the start.
        PondGrid.AutoSizeColumns(0, PondGrid.Columns.Count - 1, 0)
        PondGrid.Columns(0).MinWidth = 20
        PondGrid.Columns(0).Width = New System.Windows.GridLength(1, System.Windows.GridUnitType.Star)

    End Sub

End Class
