' Builds the single-column outlet input grid on the pond design window for whichever outlet kind
' OutletType names. Labels go into the row headers, and column 0 is filled from shared arrays
' indexed by CI or WI and Rno. The method first resets styling and clears all rows. One Select
' Case branch then adds a fixed number of rows, labels them, embeds combo boxes where a choice
' list is needed, writes defaults when stored values are zero or out of range, and focuses a
' starting cell. Some branches also write back into the shared arrays (CSM, WSL, RiserShape), so
' showing the grid can change stored data. Column sizing and dock placement are applied after the
' branch whichever case ran.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports C1.WPF.FlexGrid

Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' OutletType, Rno and the index CI or WI must be set before this is called, since every branch
    ''' reads them. Values are written by fixed row index, so adding or removing a row in one layout
    ''' means shifting both its header list and every value write after it.
    ''' </summary>
    Public Sub SetupOutletsInput()
        'Setup the Outlets Input Grid
        With OutletsInputGrid.RowHeaders
            ' The row-header column carries the labels; right-aligned at 160 wide so each label
            ' ends beside its value cell.
            .Columns(0).Width = New GridLength(160)
            CType(.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Right
        End With
        ' Column 0 is the only data column; this fixed width is replaced at the end by a star
        ' width after auto-sizing.
        OutletsInputGrid.Columns(0).Width = New GridLength(160)
        CType(OutletsInputGrid.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center

        ' Height is given as a string and converted implicitly to a number, which compiles only
        ' with Option Strict off.
        OutletsInputGrid.ColumnHeaders.Rows(0).Height = "25"
        CType(OutletsInputGrid.ColumnHeaders.Rows(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center
        CType(OutletsInputGrid.ColumnHeaders.Rows(0), RowCol).FontFamily = New Media.FontFamily("Arial Bold")
        OutletsInputGrid.ColumnHeaders(0, 0) = "Input"

        ' Clearing first makes each call rebuild from zero; without it the Rows.Add loops below
        ' would append after the previous outlet's rows, and every fixed row index would land on
        ' the wrong row.
        OutletsInputGrid.Rows.Clear()
        OutletsInputGrid.Visibility = Visibility.Visible
        CType(OutletsInputGrid.TopLeftCells.Columns(0), RowCol).HeaderHorizontalAlignment = Windows.HorizontalAlignment.Right
        CType(OutletsInputGrid.TopLeftCells.Columns(0), RowCol).HeaderFontFamily = New Media.FontFamily("Arial Bold")
        ' OutletType is matched as an exact string; anything not listed falls to Case Else and the
        ' grid is hidden instead of filled.
        Select Case OutletType
            'Detention Pond Outlets
            Case "Culvert"

                CI = 1 'Counter for primary, secondary, three culverts
                ' Each branch that sets a cell factory assigns a new MyCellFactory; the User
                ' branch and Case Else assign none, so they keep whatever factory an earlier call
                ' left.
                OutletsInputGrid.CellFactory = New MyCellFactory
                ' Fourteen rows, indices 0 to 13, matching the header list below; rows 3, 11 and
                ' 12 are then hidden or shown by shape and restrictor type.
                For X = 1 To 14
                    OutletsInputGrid.Rows.Add(New Row)
                    OutletsInputGrid.Rows(X - 1).Height = "24"
                Next

                With OutletsInputGrid
                    .TopLeftCells(0, 0) = "Primary Culvert "

                    CType(.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center
                    CType(.Columns(0), RowCol).IsReadOnly = False

                    .RowHeaders(0, 0) = "Outlet Structure = "
                    .RowHeaders(1, 0) = "Shape = "
                    .RowHeaders(2, 0) = "Diameter (" & UnitIn & ") = "
                    .RowHeaders(3, 0) = "Span (" & UnitIn & ") = "
                    .RowHeaders(4, 0) = "No. Barrels = "
                    .RowHeaders(5, 0) = "Invert Elev. (" & UnitFeet & ") = "
                    .RowHeaders(6, 0) = "Orifice Coeff. (Co) = "
                    .RowHeaders(7, 0) = "Length (" & UnitFeet & ") = "
                    .RowHeaders(8, 0) = "Barrel Slope (%) = "
                    .RowHeaders(9, 0) = "N-Value (n) = "
                    .RowHeaders(10, 0) = "Restrictor (optional) "
                    .RowHeaders(11, 0) = "Elevation (" & UnitFeet & ") = "
                    .RowHeaders(12, 0) = "Diameter (" & UnitIn & ") = "
                    .RowHeaders(13, 0) = "Active = "
                End With

                ' Row 0 shows the outlet kind itself as plain text.
                OutletsInputGrid(0, 0) = OutletType
                ' Both culvert dimensions use the "0" pattern, so a stored 18.6 shows as 19; the
                ' orifice branch formats the same arrays with "0.00".
                OutletsInputGrid(2, 0) = Format(CSR(CI, Rno), "0") 'Culvert radius
                OutletsInputGrid(3, 0) = Format(CSS(CI, Rno), "0") 'Culvert span
                ' A count of zero or less is displayed as 1; only the cell text changes, and the
                ' array keeps its stored value.
                If CSN(CI, Rno) > 0 Then
                    OutletsInputGrid(4, 0) = Format(CSN(CI, Rno), "0") 'Number of barrels
                Else
                    OutletsInputGrid(4, 0) = "1" 'Number of barrels
                End If
                ' With no positive invert stored, the elevation in Ele(0, Rno) is offered
                ' unchanged.
                If CSI(CI, Rno) > 0 Then
                    OutletsInputGrid(5, 0) = Format(CSI(CI, Rno), UnitFormat) 'Culvert invert
                Else
                    OutletsInputGrid(5, 0) = Format(Ele(0, Rno), UnitFormat) 'Culvert invert
                End If
                ' Only exactly zero counts as unset here, so the default coefficient replaces 0,
                ' while any other stored value, negative included, is shown as is.
                If CSC(CI, Rno) = 0 Then
                    OutletsInputGrid(6, 0) = Format(DefaultOrificeCoeff, "0.0#") 'Orifice coefficient
                Else
                    OutletsInputGrid(6, 0) = Format(CSC(CI, Rno), "0.0#") 'Orifice coefficient
                End If
                OutletsInputGrid(7, 0) = Format(RL(CI, Rno), UnitFormat) 'Culvert length
                OutletsInputGrid(8, 0) = Format(SINV(CI, Rno), UnitFormat) 'Culvert slope
                ' Same zero-means-unset rule for the n-value, shown with three decimals, so 0.013
                ' reads "0.013".
                If NV(CI, Rno) = 0 Then
                    OutletsInputGrid(9, 0) = Format(DefaultnValue, "0.000") 'Culvert n-value
                Else
                    OutletsInputGrid(9, 0) = Format(NV(CI, Rno), "0.000") 'Culvert n-value
                End If
                ' A new combo is created on every call and stored in the shared field, dropping
                ' the earlier one; the control itself becomes the cell value, and the negative
                ' side margins let it reach the cell edges.
                cmbCulvShape = New ComboBox
                cmbCulvShape.Margin = New Thickness(-4, 1, -4, 1)
                cmbCulvShape.Items.Add("Circular")
                cmbCulvShape.Items.Add("Rectangular")
                cmbCulvShape.Items.Add("Elliptical")
                ' CulvShape is used directly as the list index: 0 Circular, 1 Rectangular, 2
                ' Elliptical.
                cmbCulvShape.SelectedIndex = CulvShape(CI, Rno)
                ToolTipService.SetToolTip(cmbCulvShape, "")
                OutletsInputGrid(1, 0) = cmbCulvShape 'Culvert shape

                ' Circular needs one dimension, so Span is hidden and row 2 keeps the Diameter
                ' label. Rectangular and Elliptical relabel row 2 as Rise and show Span. Any other
                ' stored value leaves the labels and visibility as set above, with Span visible.
                Select Case CulvShape(CI, Rno)
                    Case 0
                        OutletsInputGrid.RowHeaders(2, 0) = "Diameter (" & UnitIn & ") = "  'Set the header of the Rise Row
                        OutletsInputGrid.Rows(3).Visible = False  'Set the visibility of the Span row
                        OutletsInputGrid.Rows(2).Background = Brushes.White    'Reset the background of theSpan 
                    Case 1, 2
                        OutletsInputGrid.RowHeaders(2, 0) = "Rise (" & UnitIn & ") = "  'Set the header of the Rise Row
                        OutletsInputGrid.Rows(2).Background = OutletsInputGrid.RowBackground   'Make the Rise cell not editable 
                        OutletsInputGrid.Rows(3).Visible = True  'Set the visibility of the Span row
                End Select

                ' The same shared combo field is reused for the restrictor choice: index 0 None, 1
                ' Rectangular Plate, 2 Circular Orifice, taken from CSRPType.
                OutletTypeCombo = New ComboBox    'Add the restricted type combo box
                OutletTypeCombo.Margin = New Thickness(-4, 1, -4, 1)
                OutletTypeCombo.Items.Add("None")
                OutletTypeCombo.Items.Add("Rectangular Plate")
                OutletTypeCombo.Items.Add("Circular Orifice")
                OutletTypeCombo.SelectedIndex = CSRPType(CI, Rno)
                ToolTipService.SetToolTip(OutletTypeCombo, "")
                OutletsInputGrid(10, 0) = OutletTypeCombo
                ' Rows 11 and 12 follow the restrictor type. None hides both, a plate shows only
                ' its elevation, and an orifice shows invert and diameter. Row 11 is relabelled in
                ' each case because both restrictor kinds share it.
                Select Case CSRPType(CI, Rno)
                    Case 0
                        OutletsInputGrid.Rows(11).Visible = False
                        OutletsInputGrid.Rows(12).Visible = False
                    Case 1
                        OutletsInputGrid.Rows(11).Visible = True
                        OutletsInputGrid.Rows(12).Visible = False
                        OutletsInputGrid.RowHeaders(11, 0) = "Elevation (" & UnitFeet & ") = "
                        OutletsInputGrid(11, 0) = Format(CSRP(CI, Rno), UnitFormat)
                    Case 2
                        OutletsInputGrid.Rows(11).Visible = True
                        OutletsInputGrid.Rows(12).Visible = True
                        OutletsInputGrid.RowHeaders(11, 0) = "Invert Elev. (" & UnitFeet & ") = "
                        If CSRP(CI, Rno) > 0 Then
                            OutletsInputGrid(11, 0) = Format(CSRP(CI, Rno), UnitFormat)
                        Else
                            ' Without a stored orifice invert, the default sits 0.01 times
                            ' SIFeetFactor above Ele(0, Rno); with Ele(0, Rno) = 100 and a factor
                            ' of 1, the cell reads 100.01 in UnitFormat.
                            OutletsInputGrid(11, 0) = Format(Ele(0, Rno) + (0.01) * SIFeetFactor, UnitFormat)
                        End If
                        OutletsInputGrid(12, 0) = Format(CSRPDia(CI, Rno), UnitFormat)
                    Case Else
                End Select

                ' Row 13 receives the Boolean itself rather than formatted text.
                OutletsInputGrid(13, 0) = ActiveCulv(CI, Rno) 'Set the active status
                ' The culvert layout has no Flows through Culvert row, and its CSM entry in the
                ' shared array is cleared each time this layout is shown.
                CSM(CI, Rno) = False

                ' Focus first, then select row 2, so editing starts on the first numeric input
                ' (diameter or rise) rather than on the label or shape combo.
                OutletsInputGrid.Focus()
                OutletsInputGrid.Select(2, 0, True)

            Case "Orifice"
                ' Nine rows, 0 to 8. The first seven mirror the culvert layout except that row 4
                ' counts holes; rows 7 and 8 add Flows through Culvert and Active.
                For X = 1 To 9
                    OutletsInputGrid.Rows.Add(New Row)
                    OutletsInputGrid.Rows(X - 1).Height = "24"
                Next

                With OutletsInputGrid
                    ' The orifice is numbered as CI - 1, so with CI = 2 the corner reads "Orifice
                    ' 1 ".
                    .TopLeftCells(0, 0) = OutletType & " " & (CI - 1).ToString & " "
                    CType(.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center
                    CType(.Columns(0), RowCol).IsReadOnly = False
                    .RowHeaders(0, 0) = "Outlet Structure = "
                    .RowHeaders(1, 0) = "Shape = "
                    .RowHeaders(2, 0) = "Diameter (" & UnitIn & ") = "
                    .RowHeaders(3, 0) = "Span (" & UnitIn & ") = "
                    .RowHeaders(4, 0) = "No. Holes = "
                    .RowHeaders(5, 0) = "Invert Elev. (" & UnitFeet & ") = "
                    .RowHeaders(6, 0) = "Orifice Coeff. (Co) = "
                    .RowHeaders(7, 0) = "Flows through Culvert = "
                    .RowHeaders(8, 0) = "Active = "
                End With

                OutletsInputGrid.CellFactory = New MyCellFactory

                OutletsInputGrid(0, 0) = OutletType & " " & (CI - 1).ToString

                ' This list has two items, so CulvShape is read here as 0 Circular or 1
                ' Rectangular only.
                cmbCulvShape = New ComboBox
                cmbCulvShape.Margin = New Thickness(-4, 1, -4, 1)
                cmbCulvShape.Items.Add("Circular")
                cmbCulvShape.Items.Add("Rectangular")
                cmbCulvShape.SelectedIndex = CulvShape(CI, Rno)
                ToolTipService.SetToolTip(cmbCulvShape, "")
                OutletsInputGrid(1, 0) = cmbCulvShape
                ' Same relabelling as the culvert case: Circular hides Span, Rectangular shows it
                ' and calls row 2 Rise.
                Select Case CulvShape(CI, Rno)
                    Case 0
                        OutletsInputGrid.RowHeaders(2, 0) = "Diameter (" & UnitIn & ") = "  'Set the header of the Rise Row
                        OutletsInputGrid.Rows(3).Visible = False  'Set the visibility of the Span row
                        OutletsInputGrid.Rows(2).Background = Brushes.White    'Reset the background of theSpan 
                    Case 1
                        OutletsInputGrid.RowHeaders(2, 0) = "Rise (" & UnitIn & ") = "  'Set the header of the Rise Row
                        OutletsInputGrid.Rows(2).Background = OutletsInputGrid.RowBackground   'Make the Rise cell not editable 
                        OutletsInputGrid.Rows(3).Visible = True  'Set the visibility of the Span row
                End Select

                ' Orifice sizes keep two decimals, so 6.5 shows as 6.50.
                OutletsInputGrid(2, 0) = Format(CSR(CI, Rno), "0.00") 'Circular radius
                OutletsInputGrid(3, 0) = Format(CSS(CI, Rno), "0.00") 'Rectangular span
                If CSN(CI, Rno) > 0 Then
                    OutletsInputGrid(4, 0) = Format(CSN(CI, Rno), "0") 'Number of barrels
                Else
                    OutletsInputGrid(4, 0) = "1" 'Number of barrels
                End If
                If CSI(CI, Rno) > 0 Then
                    OutletsInputGrid(5, 0) = Format(CSI(CI, Rno), UnitFormat) 'Culvert invert
                Else
                    ' The default orifice invert is 0.01 times SIFeetFactor above Ele(0, Rno),
                    ' unlike the culvert default, which uses Ele(0, Rno) unchanged.
                    OutletsInputGrid(5, 0) = Format(Ele(0, Rno) + (0.01) * SIFeetFactor, UnitFormat) 'Culvert invert
                End If
                If CSC(CI, Rno) = 0 Then
                    OutletsInputGrid(6, 0) = Format(DefaultOrificeCoeff, "0.0#") 'Orifice coefficient
                Else
                    OutletsInputGrid(6, 0) = Format(CSC(CI, Rno), "0.0#") 'Orifice coefficient
                End If
                ' Row 7 shows the stored CSM flag as is; only the culvert branch clears that flag.
                OutletsInputGrid(7, 0) = CSM(CI, Rno)
                OutletsInputGrid(8, 0) = ActiveCulv(CI, Rno) 'Set the active status

                OutletsInputGrid.Focus()
                OutletsInputGrid.Select(2, 0, True)

            Case "Riser"
                ' An empty shape is written back into RiserShape as Circular, so the shared array
                ' changes just by showing the grid.
                If RiserShape(Rno) = "" Then RiserShape(Rno) = "Circular"
                ' Circular and Box share one seven-row layout, and Sloped has nine rows; any other
                ' shape string adds no rows here.
                Select Case RiserShape(Rno)
                    Case "Circular", "Box"
                        For X = 1 To 7
                            OutletsInputGrid.Rows.Add(New Row)
                            OutletsInputGrid.Rows(X - 1).Height = "24"
                        Next

                        With OutletsInputGrid
                            .TopLeftCells(0, 0) = "Riser Structure "
                            CType(.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center
                            CType(.Columns(0), RowCol).IsReadOnly = False
                            .RowHeaders(0, 0) = "Outlet Structure = "
                            .RowHeaders(1, 0) = "Riser Shape = "
                            .RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                            .RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                            .RowHeaders(4, 0) = "Weir Coeff. (Cw) = "
                            .RowHeaders(5, 0) = "Flows through Culvert = "
                            .RowHeaders(6, 0) = "Active = "
                        End With

                    Case "Sloped"
                        ' This loop runs 0 to 8 and indexes Rows(X) directly, giving the same nine
                        ' rows the 1-based loops produce elsewhere.
                        For X = 0 To 8
                            OutletsInputGrid.Rows.Add(New Row)
                            OutletsInputGrid.Rows(X).Height = "24"
                        Next

                        With OutletsInputGrid
                            .TopLeftCells(0, 0) = "Riser Structure "
                            CType(.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center
                            CType(.Columns(0), RowCol).IsReadOnly = False
                            .RowHeaders(0, 0) = "Outlet Structure = "
                            .RowHeaders(1, 0) = "Riser Shape = "
                            .RowHeaders(2, 0) = "Lower Crest Elev. (" & UnitFeet & ") = "
                            .RowHeaders(3, 0) = "Upper Crest Elev. (" & UnitFeet & ") = "
                            .RowHeaders(4, 0) = "Riser Width (" & UnitFeet & ") = "
                            .RowHeaders(5, 0) = "Riser Length (" & UnitFeet & ") = "
                            .RowHeaders(6, 0) = "Overflow Coeff. (Cd) = "
                            .RowHeaders(7, 0) = "Net Open Area Ratio = "
                            .RowHeaders(8, 0) = "Active = "
                        End With
                    Case Else
                End Select

                OutletsInputGrid(0, 0) = OutletType

                OutletTypeCombo = New ComboBox
                OutletTypeCombo.Margin = New Thickness(-4, 1, -4, 1)
                OutletTypeCombo.Items.Add("Circular")
                OutletTypeCombo.Items.Add("Box")
                OutletTypeCombo.Items.Add("Sloped")
                ' The combo index follows the shape string; an unmatched string falls back to 0,
                ' Circular.
                Select Case RiserShape(Rno)
                    Case "Circular"
                        OutletTypeCombo.SelectedIndex = 0
                    Case "Box"
                        OutletTypeCombo.SelectedIndex = 1
                    Case "Sloped"
                        OutletTypeCombo.SelectedIndex = 2
                    Case Else
                        OutletTypeCombo.SelectedIndex = 0
                End Select
                ToolTipService.SetToolTip(OutletTypeCombo, "")
                OutletsInputGrid(1, 0) = OutletTypeCombo
                OutletsInputGrid.CellFactory = New MyCellFactory
                ' Values are filled by the same shape string, and every riser value is indexed by
                ' WI rather than CI.
                Select Case RiserShape(Rno)
                    Case "Circular", "Box"

                        OutletsInputGrid(2, 0) = Format(WSEL(WI, Rno), UnitFormat) 'Weir elev
                        OutletsInputGrid(3, 0) = Format(WSL(WI, Rno), UnitFormat) 'Weir length
                        If WSC(WI, Rno) = 0 Then
                            OutletsInputGrid(4, 0) = Format(DefaultWeirCoeff, "0.0#") 'Weir coefficient
                        Else
                            OutletsInputGrid(4, 0) = Format(WSC(WI, Rno), "0.0#") 'Weir coefficient
                        End If
                        ' For Circular and Box risers the Flows through Culvert cell is always
                        ' True; no stored flag is read for it.
                        OutletsInputGrid(5, 0) = True
                        OutletsInputGrid(6, 0) = ActiveWeir(WI, Rno) 'Set the active status

                        OutletsInputGrid.Focus()
                        ' Row 1 holds the shape combo, so selection starts there.
                        OutletsInputGrid.Select(1, 0, True)

                    Case "Sloped"
                        OutletsInputGrid(2, 0) = Format(WSEL(WI, Rno), UnitFormat) 'Lower crest height
                        OutletsInputGrid(3, 0) = Format(WSELUp(WI, Rno), UnitFormat) 'Upper crest height
                        OutletsInputGrid(4, 0) = Format(WSL(WI, Rno), UnitFormat) 'Riser width
                        OutletsInputGrid(5, 0) = Format(WSEX(WI, Rno), UnitFormat) 'Riser length
                        ' A coefficient outside the range above 0 up to 0.68 is shown as
                        ' DefaultOrificeCoeff. For example, 0 or 0.75 both show the default, while
                        ' 0.62 shows 0.62.
                        If WSC(WI, Rno) <= 0 Or WSC(WI, Rno) > 0.68 Then
                            OutletsInputGrid(6, 0) = Format(DefaultOrificeCoeff, "0.0#") 'Overflow Coefficient
                        Else
                            OutletsInputGrid(6, 0) = Format(WSC(WI, Rno), "0.0#") 'Overflow Coefficient
                        End If
                        ' An open-area ratio outside the range above 0 up to 1 falls back to 0.7,
                        ' written as a number rather than formatted text; a stored 0.5 shows as
                        ' "0.5".
                        If WSClog(WI, Rno) <= 0 Or WSClog(WI, Rno) > 1 Then
                            OutletsInputGrid(7, 0) = 0.7 'Open area ratio
                        Else
                            OutletsInputGrid(7, 0) = Format(WSClog(WI, Rno), "0.0#") 'Open area ratio
                        End If
                        OutletsInputGrid(8, 0) = ActiveWeir(WI, Rno) 'Set the active status

                        OutletsInputGrid.Focus()
                        OutletsInputGrid.Select(1, 0, True)

                    Case Else

                End Select


            Case "Weir"
                ' Row count follows the stored type: Broad Crested gets 8 (adding Side Slope),
                ' Compound 9 (two crest levels), and anything else 7.
                Select Case WType(WI, Rno)
                    Case "Broad Crested"
                        For X = 1 To 8
                            OutletsInputGrid.Rows.Add(New Row)
                            OutletsInputGrid.Rows(X - 1).Height = "24"
                        Next

                        With OutletsInputGrid
                            ' Weirs are numbered from WI - 1 the way orifices use CI - 1, so WI =
                            ' 3 gives "Weir 2 ".
                            .TopLeftCells(0, 0) = OutletType & " " & (WI - 1).ToString & " "
                            CType(.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center
                            CType(.Columns(0), RowCol).IsReadOnly = False
                            .RowHeaders(0, 0) = "Outlet Structure = "
                            .RowHeaders(1, 0) = "Weir Type = "
                            .RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                            .RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                            .RowHeaders(4, 0) = "Side Slope Z:1 = "
                            .RowHeaders(5, 0) = "Weir Coeff. (Cw) = "
                            .RowHeaders(6, 0) = "Flows through Culvert = "
                            .RowHeaders(7, 0) = "Active = "
                        End With

                    Case "Compound"
                        For X = 1 To 9
                            OutletsInputGrid.Rows.Add(New Row)
                            OutletsInputGrid.Rows(X - 1).Height = "24"
                        Next

                        With OutletsInputGrid
                            .TopLeftCells(0, 0) = OutletType & " " & (WI - 1).ToString & " "
                            CType(.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center
                            CType(.Columns(0), RowCol).IsReadOnly = False
                            .RowHeaders(0, 0) = "Outlet Structure = "
                            .RowHeaders(1, 0) = "Weir Type = "
                            .RowHeaders(2, 0) = "Crest Elev Down (" & UnitFeet & ") = "
                            .RowHeaders(3, 0) = "Crest Length Down, X (" & UnitFeet & ") = "
                            .RowHeaders(4, 0) = "Crest Elev Up (" & UnitFeet & ") = "
                            .RowHeaders(5, 0) = "Total Crest Length (" & UnitFeet & ") = "
                            .RowHeaders(6, 0) = "Weir Coeff. (Cw) = "
                            .RowHeaders(7, 0) = "Flows through Culvert = "
                            .RowHeaders(8, 0) = "Active = "
                        End With
                    Case Else
                        For X = 1 To 7
                            OutletsInputGrid.Rows.Add(New Row)
                            OutletsInputGrid.Rows(X - 1).Height = "24"
                        Next

                        With OutletsInputGrid
                            .TopLeftCells(0, 0) = OutletType & " " & (WI - 1).ToString & " "
                            CType(.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center
                            CType(.Columns(0), RowCol).IsReadOnly = False
                            .RowHeaders(0, 0) = "Outlet Structure = "
                            .RowHeaders(1, 0) = "Weir Type = "
                            .RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                            .RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                            .RowHeaders(4, 0) = "Weir Coeff. (Cw) = "
                            .RowHeaders(5, 0) = "Flows through Culvert = "
                            .RowHeaders(6, 0) = "Active = "
                        End With
                End Select

                OutletsInputGrid(0, 0) = OutletType & " " & (WI - 1).ToString

                OutletTypeCombo = New ComboBox
                OutletTypeCombo.Margin = New Thickness(-4, 1, -4, 1)
                OutletTypeCombo.Items.Add("Rectangular")
                OutletTypeCombo.Items.Add("Cipoletti")
                OutletTypeCombo.Items.Add("Broad Crested")
                OutletTypeCombo.Items.Add("V-notch")
                OutletTypeCombo.Items.Add("Compound")
                ' An unknown WType selects index 0 (Rectangular), which also sends it to the last
                ' value branch below and matches the seven-row layout it got above.
                Select Case WType(WI, Rno)
                    Case "Rectangular"
                        OutletTypeCombo.SelectedIndex = 0
                    Case "Cipoletti"
                        OutletTypeCombo.SelectedIndex = 1
                    Case "Broad Crested"
                        OutletTypeCombo.SelectedIndex = 2
                    Case "V-notch"
                        OutletTypeCombo.SelectedIndex = 3
                    Case "Compound"
                        OutletTypeCombo.SelectedIndex = 4
                    Case Else
                        OutletTypeCombo.SelectedIndex = 0
                End Select
                ToolTipService.SetToolTip(OutletTypeCombo, "")
                OutletsInputGrid(1, 0) = OutletTypeCombo
                OutletsInputGrid.CellFactory = New MyCellFactory
                ' These branches test the combo index, while the row count came from the WType
                ' string. The two agree because each known type maps to one index, and unknown
                ' types map to 0 and the seven-row layout.
                If OutletTypeCombo.SelectedIndex = 3 Then
                    OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                    OutletsInputGrid(2, 0) = Format(WSEL(WI, Rno), UnitFormat) 'V-notch weir elevation
                    ' For V-notch, row 3 is relabelled and WSL is read as the notch angle in
                    ' degrees rather than a crest length.
                    OutletsInputGrid.RowHeaders(3, 0) = "Notch Angle (Deg) = "
                    ' An unset angle becomes 90 and is written back into WSL, so the stored array
                    ' changes when this layout is shown.
                    If WSL(WI, Rno) = 0 Then
                        WSL(WI, Rno) = 90
                    End If
                    OutletsInputGrid(3, 0) = Format(WSL(WI, Rno), "0") 'V-notch angle
                ElseIf OutletTypeCombo.SelectedIndex = 4 Then
                    OutletsInputGrid(2, 0) = Format(WSEL(WI, Rno), UnitFormat) 'Lower crest elevation
                    ' For Compound, WSEX is shown as the lower crest length; Broad Crested reads
                    ' the same array as side slope, and the sloped riser reads it as riser length.
                    OutletsInputGrid(3, 0) = Format(WSEX(WI, Rno), UnitFormat) 'Lower crest length
                    ' A stored 90 is taken as the V-notch default left in WSL and cleared to 0
                    ' before it is shown as a length; the check looks only at the value.
                    If WSL(WI, Rno) = 90 Then
                        WSL(WI, Rno) = 0
                    End If
                    OutletsInputGrid(4, 0) = Format(WSELUp(WI, Rno), UnitFormat) 'Upper crest elevation
                    OutletsInputGrid(5, 0) = Format(WSL(WI, Rno), UnitFormat) 'Total crest length
                ElseIf OutletTypeCombo.SelectedIndex = 2 Then
                    OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                    OutletsInputGrid(2, 0) = Format(WSEL(WI, Rno), UnitFormat) 'Crest elevation
                    OutletsInputGrid.RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                    OutletsInputGrid(3, 0) = Format(WSL(WI, Rno), UnitFormat)
                    OutletsInputGrid.RowHeaders(4, 0) = "Side Slope Z:1 = "
                    OutletsInputGrid(4, 0) = Format(WSEX(WI, Rno), UnitFormat) 'Side slope
                Else
                    OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                    OutletsInputGrid(2, 0) = Format(WSEL(WI, Rno), UnitFormat) 'Crest elevation
                    OutletsInputGrid.RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                    ' Same reset as for Compound: a 90 left from the V-notch angle becomes 0
                    ' before the crest length is displayed.
                    If WSL(WI, Rno) = 90 Then
                        WSL(WI, Rno) = 0
                    End If
                    OutletsInputGrid(3, 0) = Format(WSL(WI, Rno), UnitFormat)
                End If

                ' The coefficient, culvert-flag and Active rows sit at different indices per type,
                ' matching the header lists above. Broad Crested uses 5, 6, 7; Compound uses 6, 7,
                ' 8; every other type, V-notch included, uses 4, 5, 6.
                Select Case WType(WI, Rno)
                    Case "Broad Crested"
                        If WSC(WI, Rno) = 0 Then
                            OutletsInputGrid(5, 0) = Format(DefaultWeirCoeff, "0.0#") 'Weir coefficient
                        Else
                            OutletsInputGrid(5, 0) = Format(WSC(WI, Rno), "0.0#") 'Weir coefficient
                        End If
                        OutletsInputGrid(6, 0) = WSM(WI, Rno)
                        OutletsInputGrid(7, 0) = ActiveWeir(WI, Rno) 'Set the active status


                    Case "Compound"
                        If WSC(WI, Rno) = 0 Then
                            OutletsInputGrid(6, 0) = Format(DefaultWeirCoeff, "0.0#") 'Weir coefficient
                        Else
                            OutletsInputGrid(6, 0) = Format(WSC(WI, Rno), "0.0#") 'Weir coefficient
                        End If
                        OutletsInputGrid(7, 0) = WSM(WI, Rno)
                        OutletsInputGrid(8, 0) = ActiveWeir(WI, Rno) 'Set the active status

                    Case Else
                        If WSC(WI, Rno) = 0 Then
                            OutletsInputGrid(4, 0) = Format(DefaultWeirCoeff, "0.0#") 'Weir coefficient
                        Else
                            OutletsInputGrid(4, 0) = Format(WSC(WI, Rno), "0.0#") 'Weir coefficient
                        End If
                        OutletsInputGrid(5, 0) = WSM(WI, Rno)
                        OutletsInputGrid(6, 0) = ActiveWeir(WI, Rno) 'Set the active status

                End Select
                OutletsInputGrid.Focus()
                OutletsInputGrid.Select(1, 0, True)

            Case "Perf"
                ' Here the cell factory is set before the rows are added, whereas the other
                ' branches set it afterwards.
                OutletsInputGrid.CellFactory = New MyCellFactory

                For X = 1 To 8
                    OutletsInputGrid.Rows.Add(New Row)
                    OutletsInputGrid.Rows(X - 1).Height = "24"
                Next

                With OutletsInputGrid
                    .TopLeftCells(0, 0) = "Perforated Riser "
                    CType(.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center
                    CType(.Columns(0), RowCol).IsReadOnly = False
                    .RowHeaders(0, 0) = "Outlet Structure = "
                    .RowHeaders(1, 0) = "Hole Diameter (" & UnitIn & ") = "
                    .RowHeaders(2, 0) = "No. Holes = "
                    .RowHeaders(3, 0) = "Invert Elev. (" & UnitFeet & ") = "
                    .RowHeaders(4, 0) = "Height (" & UnitFeet & ") = "
                    .RowHeaders(5, 0) = "Orifice Coeff. (Co) = "
                    .RowHeaders(6, 0) = "Flows through Culvert = "
                    .RowHeaders(7, 0) = "Active = "
                End With

                OutletsInputGrid(0, 0) = OutletType
                ' The hole diameter is read from CSR, the array holding the culvert's first
                ' dimension, and formatted with UnitFormat rather than a fixed pattern.
                OutletsInputGrid(1, 0) = Format(CSR(CI, Rno), UnitFormat) 'Hole diameter
                If CSN(CI, Rno) > 0 Then
                    OutletsInputGrid(2, 0) = Format(CSN(CI, Rno), "0") 'Number of holes
                Else
                    OutletsInputGrid(2, 0) = "1" 'Number of holes
                End If
                If CSI(CI, Rno) > 0 Then
                    OutletsInputGrid(3, 0) = Format(CSI(CI, Rno), UnitFormat) 'Perf invert
                Else
                    OutletsInputGrid(3, 0) = Format(Ele(0, Rno), UnitFormat) 'Perf invert
                End If
                ' RL, shown as length in the culvert layout, is shown here as the riser height.
                OutletsInputGrid(4, 0) = Format(RL(CI, Rno), UnitFormat) 'Perf height
                If CSC(CI, Rno) = 0 Then
                    OutletsInputGrid(5, 0) = Format(DefaultOrificeCoeff, "0.0#") 'Orifice coefficient
                Else
                    OutletsInputGrid(5, 0) = Format(CSC(CI, Rno), "0.0#") 'Orifice coefficient
                End If
                OutletsInputGrid(6, 0) = CSM(CI, Rno)
                OutletsInputGrid(7, 0) = ActiveCulv(CI, Rno) 'Set the active status

                OutletsInputGrid.Focus()
                OutletsInputGrid.Select(1, 0, True)

            Case "Exfil"
                ' Three rows: the label, the rate, and a Boolean for whether exfiltration is taken
                ' out of the outflow hydrograph; both values are indexed by Rno alone.
                For X = 1 To 3
                    OutletsInputGrid.Rows.Add(New Row)
                    OutletsInputGrid.Rows(X - 1).Height = "24"
                Next
                With OutletsInputGrid
                    .TopLeftCells(0, 0) = "Exfiltration "
                    CType(.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center
                    CType(.Columns(0), RowCol).IsReadOnly = False
                    .RowHeaders(0, 0) = "Outlet Structure = "
                    .RowHeaders(1, 0) = "Exfiltration Rate (" & UnitIn & "/hr) = "
                    .RowHeaders(2, 0) = "Extract from Outflow Hyd = "
                End With

                OutletsInputGrid(0, 0) = "Exfiltration"
                OutletsInputGrid(1, 0) = Format(ExfilRate(Rno), UnitFormat) 'Exfiltration rate
                OutletsInputGrid.CellFactory = New MyCellFactory
                OutletsInputGrid(2, 0) = ExtractExfilOutflow(Rno) 'Extract the exfil from the detention pond outflow hydrograph

                OutletsInputGrid.Focus()
                OutletsInputGrid.Select(1, 0, True)

            Case "User" 'Trying to use known stage-discharge to set up a routing
                ' Row 0 is a read-only caption row. Its data cell names the Known Q column and its
                ' header names the elevation column, so stage rows start at index 1.
                OutletsInputGrid.TopLeftCells(0, 0) = "User Defined Outflow "
                OutletsInputGrid.Rows.Add(New Row)
                OutletsInputGrid.Rows(0).Height = "24"
                OutletsInputGrid.RowHeaders(0, 0) = "Elevation (" & UnitFeet & ")"
                OutletsInputGrid(0, 0) = "Known Q (" & UnitQ & ")"
                OutletsInputGrid.Rows(0).IsReadOnly = True
                Y = 0
                ' Every tenth pond point is checked. With PondPts = 30, points 0, 10, 20 and 30
                ' are tested, and only those with a positive Acst, Cta or Ele get a row, numbered
                ' consecutively by Y.
                For X = 0 To PondPts Step 10
                    If Acst(X, Rno) > 0 Or Cta(X, Rno) > 0 Or Ele(X, Rno) > 0 Then 'Check to see if the user has entered a stage-discharge value
                        Y += 1
                        OutletsInputGrid.Rows.Add(New Row)
                        OutletsInputGrid.Rows(Y).Height = "24"
                        ' The elevation goes into the row header, so it is a label, and column 0
                        ' holds only the flow value.
                        OutletsInputGrid.RowHeaders(Y, 0) = Format(Ele(X, Rno), UnitFormat)
                        CType(OutletsInputGrid.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center
                        CType(OutletsInputGrid.Columns(0), RowCol).IsReadOnly = False
                        ' FormatQ supplies the format string based on the flow value itself.
                        OutletsInputGrid(Y, 0) = Format(KnownQ(X, Rno), FormatQ(KnownQ(X, Rno)))
                    End If
                Next

                OutletsInputGrid.Focus()
                ' Selecting row 0 and then row 2 leaves the selection on the second stage row.
                OutletsInputGrid.Select(0, 0, True)
                OutletsInputGrid.Select(2, 0, True)

            Case "Tailwater"
                For X = 1 To 2
                    OutletsInputGrid.Rows.Add(New Row)
                    OutletsInputGrid.Rows(X - 1).Height = "24"
                Next
                With OutletsInputGrid
                    .TopLeftCells(0, 0) = "Trial Tailwater "
                    CType(.Columns(0), RowCol).HorizontalAlignment = Windows.HorizontalAlignment.Center
                    CType(.Columns(0), RowCol).IsReadOnly = False
                    .RowHeaders(0, 0) = "Outlet Structure = "
                    .RowHeaders(1, 0) = "Tailwater Elev (" & UnitFeet & ") = "
                End With

                OutletTypeCombo = New ComboBox  'Add the tailwater elevation combo box to the grid
                OutletTypeCombo.Margin = New Thickness(-4, 1, -4, 1)
                OutletTypeCombo.Items.Add("None")
                ' Only points from index 1 upward with both a positive Ele and a positive Acst are
                ' offered, each as UnitFormat text after the None entry at index 0.
                For X = 1 To PondPts
                    If Ele(X, Rno) > 0 And Acst(X, Rno) > 0 Then OutletTypeCombo.Items.Add(Format(Ele(X, Rno), UnitFormat))
                Next
                If Tail(Rno) > 0 Then
                    ' The stored tailwater is matched by its formatted text, so it must format to
                    ' exactly one listed entry; otherwise IndexOf returns -1 and the combo shows
                    ' no selection.
                    OutletTypeCombo.SelectedIndex = OutletTypeCombo.Items.IndexOf(Format(Tail(Rno), UnitFormat))
                Else
                    OutletTypeCombo.SelectedIndex = 0
                End If
                ToolTipService.SetToolTip(OutletTypeCombo, "")
                OutletsInputGrid(1, 0) = OutletTypeCombo
                OutletsInputGrid.CellFactory = New MyCellFactory
                OutletsInputGrid(0, 0) = "Tailwater"
                ' The increase and decrease buttons are disabled for tailwater; no other branch of
                ' this method enables them again.
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
            Case Else
                ' Unknown outlet kinds hide the grid, which was made visible above for every other
                ' kind.
                OutletsInputGrid.Visibility = Visibility.Hidden
        End Select

        ' Auto-sizing runs first; column 0 is then switched to a star width so it fills the
        ' remaining space, with 20 as its floor.
        OutletsInputGrid.AutoSizeColumns(0, OutletsInputGrid.Columns.Count - 1, 0)
        OutletsInputGrid.Columns(0).MinWidth = 20
        OutletsInputGrid.Columns(0).Width = New GridLength(1, GridUnitType.Star)
        ' Both branches put DockOutlets in row 4 and give the grid a one-row span;
        ' ShowStageTargets only decides whether the inflow hydrograph combo is visible.
        If ShowStageTargets = True Then
            Grid.SetRow(DockOutlets, 4)
            Grid.SetRowSpan(OutletsInputGrid, 1)
            InflowHydcmb.Visibility = Visibility.Hidden
        Else
            Grid.SetRow(DockOutlets, 4)
            Grid.SetRowSpan(OutletsInputGrid, 1)
            InflowHydcmb.Visibility = Visibility.Visible
        End If

    End Sub

End Class
