' Builds the one-column outlet input grid for whichever structure OutletType names, rebuilding it
' from an empty state on every call. After fixed header styling, a Select Case adds a set number
' of 24-high rows, labels the row headers with the current unit strings, and fills column 0 from
' module-level arrays indexed by CI (culvert, orifice, perforated) or WI (riser, weir) together
' with Rno. Stored zeros or out-of-range values are shown as defaults, mostly without being
' written back. Riser, weir and tailwater place a freshly built ShapeCombo into row 1. Rows must
' exist before any header or cell is written, and the final column sizing and dock placement run
' for every type.
Option Explicit On
Imports C1.WPF.FlexGrid
Imports System.Windows.Controls
Imports System.Windows

Imports System.Math


Partial Public Class PondDesignWindow
    Inherits Window

    ''' <summary>
    ''' Reads OutletType, Rno, CI, WI and the unit strings as they stand when called, so the caller
    ''' must set them first; only the Culvert case changes CI itself.
    ''' </summary>
    Public Sub SetupOutletsInput()
        ' The row-header column gets a fixed 160 width and right alignment, so labels ending in "
        ' = " sit next to their values.
        With OutletsInputGrid.RowHeaders
            .Columns(0).Width = New GridLength(160)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With
        ' The 160 width is provisional; the end of the method auto-sizes this column and then sets
        ' it to star width.
        OutletsInputGrid.Columns(0).Width = New GridLength(160)
        OutletsInputGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
        OutletsInputGrid.ColumnHeaders.Rows(0).Height = "25"
        OutletsInputGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        OutletsInputGrid.ColumnHeaders.Rows(0).FontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        OutletsInputGrid.ColumnHeaders(0, 0) = "Input"
        ' Clearing first makes every case's rows start at index 0, which the hard-coded row
        ' numbers below rely on.
        OutletsInputGrid.Rows.Clear()
        ' Made visible unconditionally, so the Case Else branch is the only path that leaves the
        ' grid hidden.
        Me.OutletsInputGrid.Visibility = System.Windows.Visibility.Visible
        OutletsInputGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
        OutletsInputGrid.TopLeftCells.Columns(0).HeaderFontFamily = New System.Windows.Media.FontFamily("Arial Bold")
        'set up input cells here
        'Display outlet shapes.
        Select Case OutletType
            ' CI is forced to 1, so the primary culvert always reads slot 1 of the CI-indexed
            ' arrays, while orifice and perforated entries use whatever CI the caller chose.
            Case "Culvert"
                CI = 1
                OutletsInputGrid.CellFactory = New MyCellFactory
                ' Eleven rows for the eleven labels below; X - 1 turns the 1-based loop counter
                ' into 0-based row indexes 0 to 10.
                For X = 1 To 11
                    OutletsInputGrid.Rows.Add(New Row)
                    OutletsInputGrid.Rows(X - 1).Height = "24"
                Next
                With OutletsInputGrid
                    .TopLeftCells(0, 0) = "Primary Culvert "
                    .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                    .Columns(0).IsReadOnly = False
                    .RowHeaders(0, 0) = "Outlet Structure = "
                    .RowHeaders(1, 0) = "Rise (" & UnitIn & ") = "
                    .RowHeaders(2, 0) = "Span (" & UnitIn & ") = "
                    .RowHeaders(3, 0) = "No. Barrels = "
                    .RowHeaders(4, 0) = "Invert Elev. (" & UnitFeet & ") = "
                    .RowHeaders(5, 0) = "Restrictor Plate Elev. (" & UnitFeet & ") = "
                    .RowHeaders(6, 0) = "Orifice Coeff. (Co) = "
                    .RowHeaders(7, 0) = "Length (" & UnitFeet & ") = "
                    .RowHeaders(8, 0) = "Barrel Slope (%) = "
                    .RowHeaders(9, 0) = "N-Value (n) = "
                    .RowHeaders(10, 0) = "Active = "
                End With
                OutletsInputGrid(0, 0) = OutletType
                ' Rise and span are shown as whole numbers here, for example a stored 24.6
                ' displays as "25".
                OutletsInputGrid(1, 0) = Format(CSR(CI, Rno), "0")
                OutletsInputGrid(2, 0) = Format(CSS(CI, Rno), "0")
                ' A zero or negative count displays "1"; the array itself keeps its stored value.
                If CSN(CI, Rno) > 0 Then OutletsInputGrid(3, 0) = Format(CSN(CI, Rno), "0") Else OutletsInputGrid(3, 0) = "1"
                ' When CSI is not positive the invert falls back to Ele(0, Rno), the first entry
                ' of the Ele column for this Rno.
                If CSI(CI, Rno) > 0 Then OutletsInputGrid(4, 0) = Format(CSI(CI, Rno), UnitFormat) Else OutletsInputGrid(4, 0) = Format(Ele(0, Rno), UnitFormat)
                ' Row 5 holds the text "(Optional)" instead of a number when CSRP is not positive,
                ' so any code reading the cell back meets a non-numeric string.
                If CSRP(CI, Rno) > 0 Then OutletsInputGrid(5, 0) = Format(CSRP(CI, Rno), UnitFormat) Else OutletsInputGrid(5, 0) = "(Optional)"

                ' A zero coefficient is treated as unset and DefaultOrificeCoeff is shown; "0.0#"
                ' gives one or two decimals, for example 0.6 shows "0.6" and 0.62 shows "0.62".
                If CSC(CI, Rno) = 0 Then OutletsInputGrid(6, 0) = Format(DefaultOrificeCoeff, "0.0#") Else OutletsInputGrid(6, 0) = Format(CSC(CI, Rno), "0.0#")
                OutletsInputGrid(7, 0) = Format(RL(CI, Rno), UnitFormat)
                OutletsInputGrid(8, 0) = Format(SINV(CI, Rno), UnitFormat)
                If NV(CI, Rno) = 0 Then OutletsInputGrid(9, 0) = Format(DefaultnValue, "0.000") Else OutletsInputGrid(9, 0) = Format(NV(CI, Rno), "0.000")
                ' The value goes in unformatted, unlike the numeric rows above.
                OutletsInputGrid(10, 0) = ActiveCulv(CI, Rno)
                ' The culvert layout has no "Flows through Culvert" row, and this line resets CSM
                ' for slot 1 to False each time the culvert is displayed.
                CSM(CI, Rno) = False

                OutletsInputGrid.Focus()
                ' Selection starts on row 1, skipping the Outlet Structure row; the same pattern
                ' ends most cases below.
                OutletsInputGrid.Select(1, 0, True)
            Case "Orifice"
                For X = 1 To 8
                    OutletsInputGrid.Rows.Add(New Row)
                    OutletsInputGrid.Rows(X - 1).Height = "24"
                Next
                With OutletsInputGrid
                    ' The label shows CI - 1, so CI 2 appears as "Orifice 1"; slot 1 is the one
                    ' the Culvert case takes over.
                    .TopLeftCells(0, 0) = OutletType & " " & Int(CI - 1).ToString & " "
                    .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                    .Columns(0).IsReadOnly = False
                    .RowHeaders(0, 0) = "Outlet Structure = "
                    .RowHeaders(1, 0) = "Rise (" & UnitIn & ") = "
                    .RowHeaders(2, 0) = "Span (" & UnitIn & ") = "
                    .RowHeaders(3, 0) = "No. Barrels = "
                    .RowHeaders(4, 0) = "Invert Elev. (" & UnitFeet & ") = "
                    .RowHeaders(5, 0) = "Orifice Coeff. (Co) = "
                    .RowHeaders(6, 0) = "Flows through Culvert = "
                    .RowHeaders(7, 0) = "Active = "
                End With
                ' Every case except User installs a new MyCellFactory; the User case keeps
                ' whatever factory the previous call left.
                OutletsInputGrid.CellFactory = New MyCellFactory
                OutletsInputGrid(0, 0) = OutletType & " " & Int(CI - 1).ToString
                ' Orifice rise and span keep two decimals, unlike the culvert's whole numbers, for
                ' example 4.5 shows "4.50".
                OutletsInputGrid(1, 0) = Format(CSR(CI, Rno), "0.00")
                OutletsInputGrid(2, 0) = Format(CSS(CI, Rno), "0.00")
                If CSN(CI, Rno) > 0 Then OutletsInputGrid(3, 0) = Format(CSN(CI, Rno), "0") Else OutletsInputGrid(3, 0) = "1"
                ' The fallback invert sits 0.01 * SIFeetFactor above Ele(0, Rno), for example
                ' 100.00 with a factor of 1 gives 100.01.
                If CSI(CI, Rno) > 0 Then OutletsInputGrid(4, 0) = Format(CSI(CI, Rno), UnitFormat) Else OutletsInputGrid(4, 0) = Format(Ele(0, Rno) + (0.01 * SIFeetFactor), UnitFormat)
                If CSC(CI, Rno) = 0 Then OutletsInputGrid(5, 0) = Format(DefaultOrificeCoeff, "0.0#") Else OutletsInputGrid(5, 0) = Format(CSC(CI, Rno), "0.0#")
                ' Unlike the culvert, orifices display their stored CSM flag in row 6.
                OutletsInputGrid(6, 0) = CSM(CI, Rno)
                OutletsInputGrid(7, 0) = ActiveCulv(CI, Rno)
                OutletsInputGrid.Focus()
                OutletsInputGrid.Select(1, 0, True)
            Case "Riser"
                ' An empty shape is written back as "Circular", so later code sees the default,
                ' not just this display.
                If RiserShape(Rno) = "" Then RiserShape(Rno) = "Circular"
                ' Circular and Box share a seven-row layout; Sloped needs nine rows for its two
                ' crest elevations, width, length, coefficient and area ratio.
                Select Case RiserShape(Rno)
                    Case "Circular", "Box"
                        For X = 1 To 7
                            OutletsInputGrid.Rows.Add(New Row)
                            OutletsInputGrid.Rows(X - 1).Height = "24"
                        Next
                        With OutletsInputGrid
                            .TopLeftCells(0, 0) = "Riser Structure "
                            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                            .Columns(0).IsReadOnly = False
                            .RowHeaders(0, 0) = "Outlet Structure = "
                            .RowHeaders(1, 0) = "Riser Shape = "
                            .RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                            .RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                            .RowHeaders(4, 0) = "Weir Coeff. (Cw) = "
                            .RowHeaders(5, 0) = "Flows through Culvert = "
                            .RowHeaders(6, 0) = "Active = "
                        End With

                    Case "Sloped"
                        ' This loop runs 0 to 8 and indexes rows directly, giving the same nine
                        ' rows as a 1-to-9 loop with X - 1.
                        For X = 0 To 8
                            OutletsInputGrid.Rows.Add(New Row)
                            OutletsInputGrid.Rows(X).Height = "24"
                        Next
                        With OutletsInputGrid
                            .TopLeftCells(0, 0) = "Riser Structure "
                            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                            .Columns(0).IsReadOnly = False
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

                End Select
                OutletsInputGrid(0, 0) = OutletType
                ' A new ComboBox replaces ShapeCombo on every call; the control itself becomes the
                ' cell value of row 1.
                ShapeCombo = New ComboBox
                ' The negative horizontal margins let the combo spread past the cell padding.
                ShapeCombo.Margin = New Windows.Thickness(-4, 1, -4, 1)
                ' Item order matters: the SelectedIndex mapping below assumes Circular 0, Box 1,
                ' Sloped 2.
                ShapeCombo.Items.Add("Circular")
                ShapeCombo.Items.Add("Box")
                ShapeCombo.Items.Add("Sloped")
                Select Case RiserShape(Rno)
                    Case "Circular" : ShapeCombo.SelectedIndex = 0
                    Case "Box" : ShapeCombo.SelectedIndex = 1
                    Case "Sloped" : ShapeCombo.SelectedIndex = 2
                    ' Any other stored shape selects index 0 in the combo, but RiserShape keeps
                    ' its stored value.
                    Case Else : ShapeCombo.SelectedIndex = 0
                End Select
                ToolTipService.SetToolTip(ShapeCombo, "")
                OutletsInputGrid(1, 0) = ShapeCombo
                OutletsInputGrid.CellFactory = New MyCellFactory
                Select Case RiserShape(Rno)
                    Case "Circular", "Box"
                        ' Riser values come from the WI-indexed weir arrays, so a riser and a weir
                        ' with the same WI and Rno share storage.
                        OutletsInputGrid(2, 0) = Format(WSEL(WI, Rno), UnitFormat)
                        OutletsInputGrid(3, 0) = Format(WSL(WI, Rno), UnitFormat)
                        If WSC(WI, Rno) = 0 Then OutletsInputGrid(4, 0) = Format(DefaultWeirCoeff, "0.0#") Else OutletsInputGrid(4, 0) = Format(WSC(WI, Rno), "0.0#")
                        ' Row 5 is always shown as True for circular and box risers; it is not
                        ' read from WSM.
                        OutletsInputGrid(5, 0) = True
                        OutletsInputGrid(6, 0) = ActiveWeir(WI, Rno)
                        OutletsInputGrid.Focus()
                        OutletsInputGrid.Select(1, 0, True)
                    Case "Sloped"
                        OutletsInputGrid(2, 0) = Format(WSEL(WI, Rno), UnitFormat)
                        OutletsInputGrid(3, 0) = Format(WSELUp(WI, Rno), UnitFormat)
                        OutletsInputGrid(4, 0) = Format(WSL(WI, Rno), UnitFormat)
                        OutletsInputGrid(5, 0) = Format(WSEX(WI, Rno), UnitFormat)
                        ' Only coefficients in (0, 0.68] are shown as stored; anything else shows
                        ' DefaultOrificeCoeff, for example 0.75 or 0 both display the default.
                        If WSC(WI, Rno) <= 0 Or WSC(WI, Rno) > 0.68 Then OutletsInputGrid(6, 0) = Format(DefaultOrificeCoeff, "0.0#") Else OutletsInputGrid(6, 0) = Format(WSC(WI, Rno), "0.0#")
                        ' A ratio outside (0, 1] shows the number 0.7 unformatted, while a valid
                        ' ratio is a formatted string, for example 0.5 shows "0.5".
                        If WSClog(WI, Rno) <= 0 Or WSClog(WI, Rno) > 1 Then OutletsInputGrid(7, 0) = 0.7 Else OutletsInputGrid(7, 0) = Format(WSClog(WI, Rno), "0.0#")
                        OutletsInputGrid(8, 0) = ActiveWeir(WI, Rno)
                        OutletsInputGrid.Focus()
                        OutletsInputGrid.Select(1, 0, True)
                End Select

            Case "Weir"
                ' Broad Crested needs an eighth row for Side Slope; every other weir type,
                ' including an unknown one, gets the seven-row layout.
                Select Case WType(WI, Rno)
                Case "Broad Crested"
                    For X = 1 To 8
                        OutletsInputGrid.Rows.Add(New Row)
                        OutletsInputGrid.Rows(X - 1).Height = "24"
                    Next
                    With OutletsInputGrid
                        .TopLeftCells(0, 0) = OutletType & " " & Int(WI - 1).ToString & " "
                        .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                        .Columns(0).IsReadOnly = False
                        .RowHeaders(0, 0) = "Outlet Structure = "
                        .RowHeaders(1, 0) = "Weir Type = "
                        .RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                        .RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                        .RowHeaders(4, 0) = "Side Slope Z:1 = "
                        .RowHeaders(5, 0) = "Weir Coeff. (Cw) = "
                        .RowHeaders(6, 0) = "Flows through Culvert = "
                        .RowHeaders(7, 0) = "Active = "
                    End With
                Case Else
                    For X = 1 To 7
                        OutletsInputGrid.Rows.Add(New Row)
                        OutletsInputGrid.Rows(X - 1).Height = "24"
                    Next
                    With OutletsInputGrid
                        .TopLeftCells(0, 0) = OutletType & " " & Int(WI - 1).ToString & " "
                        .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                        .Columns(0).IsReadOnly = False
                        .RowHeaders(0, 0) = "Outlet Structure = "
                        .RowHeaders(1, 0) = "Weir Type = "
                        .RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                        .RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                        .RowHeaders(4, 0) = "Weir Coeff. (Cw) = "
                        .RowHeaders(5, 0) = "Flows through Culvert = "
                        .RowHeaders(6, 0) = "Active = "
                    End With
                End Select
                ' The displayed number is WI - 1, for example WI 3 shows "Weir 2".
                OutletsInputGrid(0, 0) = OutletType & " " & Int(WI - 1).ToString
                ShapeCombo = New ComboBox
                ShapeCombo.Margin = New Windows.Thickness(-4, 1, -4, 1)
                ' The indexes these items receive (Broad Crested 2, V-notch 3, Compound 4) are
                ' what the If chain below tests.
                ShapeCombo.Items.Add("Rectangular")
                ShapeCombo.Items.Add("Cipoletti")
                ShapeCombo.Items.Add("Broad Crested")
                ShapeCombo.Items.Add("V-notch")
                ShapeCombo.Items.Add("Compound")
                Select Case WType(WI, Rno)
                    Case "Rectangular" : ShapeCombo.SelectedIndex = 0
                    Case "Cipoletti" : ShapeCombo.SelectedIndex = 1
                    Case "Broad Crested" : ShapeCombo.SelectedIndex = 2
                    Case "V-notch" : ShapeCombo.SelectedIndex = 3
                    Case "Compound" : ShapeCombo.SelectedIndex = 4
                    ' An unrecognised WType selects index 0 here and also takes the seven-row Case
                    ' Else layout, so both stay consistent.
                    Case Else : ShapeCombo.SelectedIndex = 0
                End Select
                ToolTipService.SetToolTip(ShapeCombo, "")
                OutletsInputGrid(1, 0) = ShapeCombo
                OutletsInputGrid.CellFactory = New MyCellFactory
                ' Headers for rows 2 and 3 are rewritten to suit the selected type; for V-notch,
                ' WSL is shown as the notch angle.
                If ShapeCombo.SelectedIndex = 3 Then
                    OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                    OutletsInputGrid(2, 0) = Format(WSEL(WI, Rno), UnitFormat)
                    OutletsInputGrid.RowHeaders(3, 0) = "Notch Angle (Deg) = "
                    ' A zero angle is replaced with 90 and written back into WSL, not just
                    ' displayed.
                    If WSL(WI, Rno) = 0 Then WSL(WI, Rno) = 90
                    OutletsInputGrid(3, 0) = Format(WSL(WI, Rno), "0")
                ElseIf ShapeCombo.SelectedIndex = 4 Then
                    ' Compound packs two values into each cell, joined by ", ": WSEL then WSELUp
                    ' in row 2, WSL then WSEX in row 3, so anything reading these cells must split
                    ' them.
                    OutletsInputGrid.RowHeaders(2, 0) = "Crest Elev Dn, Up (" & UnitFeet & ") = "
                    OutletsInputGrid(2, 0) = Format(WSEL(WI, Rno), UnitFormat) & ", " & Format(WSELUp(WI, Rno), UnitFormat)
                    OutletsInputGrid.RowHeaders(3, 0) = "Total Crest Length, X (" & UnitFeet & ") = "
                    OutletsInputGrid(3, 0) = Format(WSL(WI, Rno), UnitFormat) & ", " & Format(WSEX(WI, Rno), UnitFormat)
                ElseIf ShapeCombo.SelectedIndex = 2 Then
                    OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                    OutletsInputGrid(2, 0) = Format(WSEL(WI, Rno), UnitFormat)
                    OutletsInputGrid.RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                    OutletsInputGrid(3, 0) = Format(WSL(WI, Rno), UnitFormat)
                    OutletsInputGrid.RowHeaders(4, 0) = "Side Slope Z:1 = "
                    OutletsInputGrid(4, 0) = Format(WSEX(WI, Rno), UnitFormat)
                Else
                    OutletsInputGrid.RowHeaders(2, 0) = "Crest Elevation (" & UnitFeet & ") = "
                    OutletsInputGrid(2, 0) = Format(WSEL(WI, Rno), UnitFormat)
                    OutletsInputGrid.RowHeaders(3, 0) = "Crest Length (" & UnitFeet & ") = "
                    OutletsInputGrid(3, 0) = Format(WSL(WI, Rno), UnitFormat)
                End If
                ' The coefficient, culvert flag and active rows shift down by one for Broad
                ' Crested because of its side-slope row: rows 5-7 there, rows 4-6 otherwise.
                Select Case WType(WI, Rno)
                    Case "Broad Crested"
                        If WSC(WI, Rno) = 0 Then OutletsInputGrid(5, 0) = Format(DefaultWeirCoeff, "0.0#") Else OutletsInputGrid(5, 0) = Format(WSC(WI, Rno), "0.0#")
                        OutletsInputGrid(6, 0) = WSM(WI, Rno)
                        OutletsInputGrid(7, 0) = ActiveWeir(WI, Rno)
                    Case Else
                        If WSC(WI, Rno) = 0 Then OutletsInputGrid(4, 0) = Format(DefaultWeirCoeff, "0.0#") Else OutletsInputGrid(4, 0) = Format(WSC(WI, Rno), "0.0#")
                        OutletsInputGrid(5, 0) = WSM(WI, Rno)
                        OutletsInputGrid(6, 0) = ActiveWeir(WI, Rno)
                End Select
                OutletsInputGrid.Focus()
                OutletsInputGrid.Select(1, 0, True)

            Case "Perf"
                ' The perforated riser reuses the CI-indexed culvert arrays, with RL shown as
                ' Height in row 5.
                OutletsInputGrid.CellFactory = New MyCellFactory
                For X = 1 To 9
                    OutletsInputGrid.Rows.Add(New Row)
                    OutletsInputGrid.Rows(X - 1).Height = "24"
                Next
                With OutletsInputGrid
                    .TopLeftCells(0, 0) = "Perforated Riser "
                    .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                    .Columns(0).IsReadOnly = False
                    .RowHeaders(0, 0) = "Outlet Structure = "
                    .RowHeaders(1, 0) = "Rise (" & UnitIn & ") = "
                    .RowHeaders(2, 0) = "Span (" & UnitIn & ") = "
                    .RowHeaders(3, 0) = "No. Perforations = "
                    .RowHeaders(4, 0) = "Invert Elev. (" & UnitFeet & ") = "
                    .RowHeaders(5, 0) = "Height (" & UnitFeet & ") = "
                    .RowHeaders(6, 0) = "Orifice Coeff. (Co) = "
                    .RowHeaders(7, 0) = "Flows through Culvert = "
                    .RowHeaders(8, 0) = "Active = "
                End With
                OutletsInputGrid(0, 0) = OutletType
                ' Rise and span use UnitFormat here, unlike the "0" and "0.00" formats of the
                ' culvert and orifice cases.
                OutletsInputGrid(1, 0) = Format(CSR(CI, Rno), UnitFormat)
                OutletsInputGrid(2, 0) = Format(CSS(CI, Rno), UnitFormat)
                If CSN(CI, Rno) > 0 Then OutletsInputGrid(3, 0) = Format(CSN(CI, Rno), "0") Else OutletsInputGrid(3, 0) = "1"
                If CSI(CI, Rno) > 0 Then OutletsInputGrid(4, 0) = Format(CSI(CI, Rno), UnitFormat) Else OutletsInputGrid(4, 0) = Format(Ele(0, Rno), UnitFormat)
                OutletsInputGrid(5, 0) = Format(RL(CI, Rno), UnitFormat)
                If CSC(CI, Rno) = 0 Then OutletsInputGrid(6, 0) = Format(DefaultOrificeCoeff, "0.0#") Else OutletsInputGrid(6, 0) = Format(CSC(CI, Rno), "0.0#")
                OutletsInputGrid(7, 0) = CSM(CI, Rno)
                OutletsInputGrid(8, 0) = ActiveCulv(CI, Rno)
                OutletsInputGrid.Focus()
                OutletsInputGrid.Select(1, 0, True)
            Case "Exfil"
                ' Three rows only; the exfiltration values are indexed by Rno alone, not by CI or
                ' WI.
                For X = 1 To 3
                    OutletsInputGrid.Rows.Add(New Row)
                    OutletsInputGrid.Rows(X - 1).Height = "24"
                Next
                With OutletsInputGrid
                    .TopLeftCells(0, 0) = "Exfiltration "
                    .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                    .Columns(0).IsReadOnly = False
                    .RowHeaders(0, 0) = "Outlet Structure = "
                    .RowHeaders(1, 0) = "Exfiltration Rate (" & UnitIn & "/hr) = "
                    .RowHeaders(2, 0) = "Extract from Outflow Hyd = "
                End With
                OutletsInputGrid(0, 0) = "Exfiltration"
                OutletsInputGrid(1, 0) = Format(ExfilRate(Rno), UnitFormat)
                OutletsInputGrid.CellFactory = New MyCellFactory
                ' ExtractExfilOutflow is placed unformatted in row 2.
                OutletsInputGrid(2, 0) = ExtractExfilOutflow(Rno)
                OutletsInputGrid.Focus()
                OutletsInputGrid.Select(1, 0, True)

            Case "User"
                ' The User layout differs from the others: row 0 is a read-only caption row, and
                ' each later row header holds an elevation rather than a label.
                OutletsInputGrid.TopLeftCells(0, 0) = "User Defined Outflow "
                OutletsInputGrid.Rows.Add(New Row)
                OutletsInputGrid.Rows(0).Height = "24"
                OutletsInputGrid.RowHeaders(0, 0) = "Elevation (" & UnitFeet & ")"
                OutletsInputGrid(0, 0) = "Known Q (" & UnitQ & ")"
                OutletsInputGrid.Rows(0).IsReadOnly = True
                ' Y counts the data rows added so far, so they stay contiguous even when sampled
                ' points are skipped.
                Y = 0
                ' Every tenth point from 0 to PondPts is sampled, and a point is kept if any of
                ' Acst, Cta or Ele is positive; for example, if points 0, 10 and 20 qualify they
                ' fill rows 1 to 3.
                For X = 0 To PondPts Step 10
                    If Acst(X, Rno) > 0 Or Cta(X, Rno) > 0 Or Ele(X, Rno) > 0 Then
                        Y += 1
                        OutletsInputGrid.Rows.Add(New Row)
                        OutletsInputGrid.Rows(Y).Height = "24"
                        OutletsInputGrid.RowHeaders(Y, 0) = Format(Ele(X, Rno), UnitFormat)
                        ' These column settings repeat on every kept point with the same values.
                        OutletsInputGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                        OutletsInputGrid.Columns(0).IsReadOnly = False
                        OutletsInputGrid(Y, 0) = Format(KnownQ(X, Rno), UnitFormat)
                    End If
                Next
                OutletsInputGrid.Focus()
                OutletsInputGrid.Select(0, 0, True)
                ' The final selection is row 2, the second data row; selecting row 0 first only
                ' changes the interim selection.
                OutletsInputGrid.Select(2, 0, True)

            Case "Tailwater"
                For X = 1 To 2
                    OutletsInputGrid.Rows.Add(New Row)
                    OutletsInputGrid.Rows(X - 1).Height = "24"
                Next
                With OutletsInputGrid
                    .TopLeftCells(0, 0) = "Tailwater "
                    .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                    .Columns(0).IsReadOnly = False
                    .RowHeaders(0, 0) = "Outlet Structure = "
                    .RowHeaders(1, 0) = "Tailwater Elev (" & UnitFeet & ") = "
                End With
                ShapeCombo = New ComboBox
                ShapeCombo.Margin = New Windows.Thickness(-4, 1, -4, 1)
                ShapeCombo.Items.Add("None")
                ' Candidate elevations start at index 1, not 0, and need both Ele and Acst
                ' positive; each is formatted with UnitFormat so it can be matched as text below.
                For X = 1 To PondPts
                    If Ele(X, Rno) > 0 And Acst(X, Rno) > 0 Then ShapeCombo.Items.Add(Format(Ele(X, Rno), UnitFormat))
                Next
                ' The stored tailwater is matched by its formatted string; if no item matches,
                ' IndexOf returns -1 and the combo ends with nothing selected.
                If Tail(Rno) > 0 Then ShapeCombo.SelectedIndex = ShapeCombo.Items.IndexOf(Format(Tail(Rno), UnitFormat)) Else ShapeCombo.SelectedIndex = 0
                ToolTipService.SetToolTip(ShapeCombo, "")
                ' The combo goes into row 1, and since the grid is in unbound mode, Tailwater gets
                ' no focus or initial selection call.
                OutletsInputGrid(1, 0) = ShapeCombo
                OutletsInputGrid.CellFactory = New MyCellFactory
                OutletsInputGrid(0, 0) = "Tailwater"
                ' Only this case disables the increase and decrease buttons, and no other branch
                ' of this method turns them back on.
                ButIncrease.IsEnabled = False
                ButDecrease.IsEnabled = False
            Case Else
                ' Hiding the grid does not end the method; the sizing and layout steps below still
                ' run.
                OutletsInputGrid.Visibility = Visibility.Hidden
        End Select
        ' Columns are auto-sized first, then column 0 is set to star width so it fills the
        ' remaining space but never drops below 20.
        OutletsInputGrid.AutoSizeColumns(0, OutletsInputGrid.Columns.Count - 1, 0)
        OutletsInputGrid.Columns(0).MinWidth = 20
        OutletsInputGrid.Columns(0).Width = New GridLength(1, GridUnitType.Star)
        ' Both branches put DockOutlets in row 4 with a grid row span of 1; the only difference is
        ' that InflowHydcmb is hidden when ShowStageTargets is True.
        If ShowStageTargets = True Then
            Grid.SetRow(DockOutlets, 4)
            Grid.SetRowSpan(OutletsInputGrid, 1)
            InflowHydcmb.Visibility = Windows.Visibility.Hidden
        Else
            Grid.SetRow(DockOutlets, 4)
            Grid.SetRowSpan(OutletsInputGrid, 1)
            InflowHydcmb.Visibility = Windows.Visibility.Visible
        End If
    End Sub

End Class
