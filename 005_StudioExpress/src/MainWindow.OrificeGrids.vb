' Builds and refreshes the orifice screens of the main window: the input grid, the numbered
' orifice list and the results table. SetupOrifInputGrid lays out fifteen fixed rows, group
' headers and two combo boxes, then calls UpdateOrifInputGrid to fill them from the per-orifice
' arrays indexed by OrNo. UpdateOrifInputGrid shows or hides rows by orifice type and picks the
' editor for row 12 by discharge method. It then rebuilds the list through UpdateOrList and
' selects the entry for OrNo. SetupOrifOutputGrid sizes the results table from NPointsOr(OrNo).
' Every method addresses rows by hard-coded index, so inserting a row shifts all of them.
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window


#Region "ORIFICE INPUT ======================================================================================================"
    ''' <summary>
    ''' Builds the input grid from scratch, including headers, rows, labels and combo boxes, and
    ''' must run before UpdateOrifInputGrid, which writes into those rows and combos.
    ''' </summary>
    Public Sub SetupOrifInputGrid()

        Dim gpR As GridPanel
        Dim gpC As GridPanel

        ' OrNo is 1-based, as OrList.SelectedIndex = OrNo - 1 later shows, so zero or negative is
        ' raised to 1 before it indexes the arrays.
        If OrNo <= 0 Then OrNo = 1

        gpR = OrInputGrid.RowHeaders
        gpR.Columns(0).Width = New GridLength(140)
        gpR.Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        OrInputGrid.Columns(0).Width = New GridLength(180)
        OrInputGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Left
        OrInputGrid.Marquee.StrokeThickness = 1

        gpC = OrInputGrid.ColumnHeaders
        gpC.Rows(0).Height = 25
        gpC.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        gpC.Rows(0).FontFamily = New Windows.Media.FontFamily("Arial Bold")
        ' The column header carries the current orifice number, e.g. OrNo = 3 shows "3";
        ' UpdateOrifInputGrid rewrites it on every refresh.
        gpC(0, 0) = Format(OrNo, "#0")

        OrInputGrid.TopLeftCells(0, 0) = "Orifice Number "
        OrInputGrid.TopLeftCells.Columns(0).HeaderHorizontalAlignment = HorizontalAlignment.Right
        OrInputGrid.TopLeftCells.Columns(0).HeaderFontFamily = New Windows.Media.FontFamily("Arial Bold")

        ' Clearing first keeps repeated setup calls from stacking extra rows; the indices in the
        ' comments below assume the rows are added in exactly this order from 0.
        OrInputGrid.Rows.Clear()
        OrInputGrid.Visibility = Visibility.Visible

        OrInputGrid.CellFactory = New MyCellFactory

        ' Add rows
        OrInputGrid.Rows.Add(New Row())             '0 Name
        ' Group rows sit at 1, 10 and 13; UpdateOrifInputGrid expands them all and collapses them
        ' all when the type is 0.
        OrInputGrid.Rows.Add(New GroupRow())        '1 Orifice
        OrInputGrid.Rows.Add(New Row())             '2 Orifice Shape Type
        OrInputGrid.Rows.Add(New Row())             '3 Diameter or Rise
        OrInputGrid.Rows.Add(New Row())             '4 Span (optional - just for box orifice)
        OrInputGrid.Rows.Add(New Row())             '5 Number of Holes
        OrInputGrid.Rows.Add(New Row())             '6 Orifice Height
        OrInputGrid.Rows.Add(New Row())             '7 Centroid Elevation
        OrInputGrid.Rows.Add(New Row())             '8 Max. Headwater Elev
        OrInputGrid.Rows.Add(New Row())             '9 Coefficient, Co
        OrInputGrid.Rows.Add(New GroupRow())        '10 Discharge
        OrInputGrid.Rows.Add(New Row())             '11 Discharge Method
        OrInputGrid.Rows.Add(New Row())             '12 Number of Increments
        OrInputGrid.Rows.Add(New GroupRow())        '13 Tailwater 
        OrInputGrid.Rows.Add(New Row())             '14 Tailwater Elev

        ' Set headers 
        With OrInputGrid
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Left
            .Columns(0).IsReadOnly = False
            .RowHeaders(0, 0) = "Name "

            .RowHeaders(2, 0) = "Orifice Type "
            .RowHeaders(3, 0) = "Diameter (" & UnitIn & ") "
            .RowHeaders(4, 0) = "Span (" & UnitIn & ") "
            .RowHeaders(5, 0) = "No. Holes "
            .RowHeaders(6, 0) = "Plate Height (" & UnitFeet & ") "
            .RowHeaders(7, 0) = "Centroid Elevation (" & UnitFeet & ") "
            .RowHeaders(8, 0) = "Max. Headwater (" & UnitFeet & ") "
            .RowHeaders(9, 0) = "Orifice Coefficient, Co "

            .RowHeaders(11, 0) = "Discharge Method "
            .RowHeaders(12, 0) = "No. Increments "

            .RowHeaders(14, 0) = "Tailwater Elev (" & UnitFeet & ") "

        End With

        ' Set group names 
        OrInputGrid(1, 0) = "Orifice"
        ' Group header rows are read-only so their labels cannot be typed over.
        OrInputGrid.Rows(1).IsReadOnly = True
        OrInputGrid(10, 0) = "Discharge"
        OrInputGrid.Rows(10).IsReadOnly = True
        OrInputGrid(13, 0) = "Tailwater"
        OrInputGrid.Rows(13).IsReadOnly = True

        ' Build combo boxes
        OrShapecmb = New ComboBox
        ' Negative left and right margins stretch the combo to the cell edges.
        OrShapecmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
        OrShapecmb.Padding = New Thickness(5, 2, 0, 0)
        OrShapecmb.IsTabStop = False
        OrShapecmb.Background = OrInputGrid.Background
        ' Item positions match OrType values: 0 is the placeholder (no orifice), 1 circular, 2
        ' rectangular, 3 plate, because UpdateOrifInputGrid sets SelectedIndex straight from
        ' OrType(OrNo).
        OrShapecmb.Items.Add("Show choices...")
        OrShapecmb.Items.Add("Circular")
        OrShapecmb.Items.Add("Rectangular")
        OrShapecmb.Items.Add("Orifice Plate")
        OrShapecmb.SelectedIndex = 0
        OrInputGrid(2, 0) = OrShapecmb
        ' The row is read-only so the grid's own text editor does not take over the cell holding
        ' the combo.
        OrInputGrid.Rows(2).IsReadOnly = True

        OrMethodcmb = New ComboBox
        OrMethodcmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
        OrMethodcmb.Padding = New Thickness(5, 2, 0, 0)
        OrMethodcmb.IsTabStop = False
        OrMethodcmb.Background = OrInputGrid.Background
        ' Positions 0 to 3 match the OrMethod values tested by the Select Case in
        ' UpdateOrifInputGrid.
        OrMethodcmb.Items.Add("Q vs Head")
        OrMethodcmb.Items.Add("Known Q")
        OrMethodcmb.Items.Add("Known Head")
        OrMethodcmb.Items.Add("User-defined")
        OrMethodcmb.SelectedIndex = 0
        OrInputGrid(11, 0) = OrMethodcmb
        OrInputGrid.Rows(11).IsReadOnly = True

        ' set last column to variable size
        Dim i As Integer = OrInputGrid.Columns.Count - 1
        ' Star width lets the last column take the leftover width, and MinWidth 1 stops it from
        ' collapsing entirely.
        OrInputGrid.Columns(i).MinWidth = 1
        OrInputGrid.Columns(i).Width = New GridLength(1, GridUnitType.Star)

        ' Values are filled only after the rows and both combos exist.
        Call UpdateOrifInputGrid()

        OrInputGrid.Select(0, 0, False)

    End Sub

    ''' <summary>
    ''' Copies the stored values for OrNo into the grid. Positive numbers are formatted, and zero or
    ''' negative values mostly show as an empty cell. Row visibility and labels are switched per
    ''' type.
    ''' </summary>
    Public Sub UpdateOrifInputGrid()

        OrInputGrid.ColumnHeaders(0, 0) = Format(OrNo, "#0")
        OrInputGrid(0, 0) = OrId(OrNo)
        OrShapecmb.SelectedIndex = OrType(OrNo)

        Dim group As GroupRow
        ' All groups are expanded first, so a collapse left by an earlier type 0 orifice does not
        ' carry over.
        For Each group In OrInputGrid.Rows.OfType(Of GroupRow)()
            group.IsCollapsed = False
        Next

        ' Hidden by default; only the IsReg = False branches below show it again.
        OrTvLabel.Visibility = Visibility.Hidden

        Select Case OrType(OrNo)

            Case 0 ' no orifice
                For Each group In OrInputGrid.Rows.OfType(Of GroupRow)()
                    group.IsCollapsed = True
                Next

            Case 1  'CIRCULAR
                OrInputGrid.RowHeaders(3, 0) = "Diameter (" & UnitIn & ") "
                If OrDia(OrNo) > 0 Then
                    OrInputGrid(3, 0) = Format(OrDia(OrNo), UnitFormatB)
                Else
                    OrInputGrid(3, 0) = ""
                End If
                ' When My.Settings.IsReg is False, the stored diameter is overwritten with 150
                ' under GoMetric or 6 otherwise. The cell shows that value with a trailing "*",
                ' replacing what was written just above.
                If My.Settings.IsReg = False Then
                    If GoMetric = True Then OrDia(OrNo) = 150 Else OrDia(OrNo) = 6
                    OrInputGrid(3, 0) = Format(OrDia(OrNo), InchmmFormat) & "*"
                    OrTvLabel.Visibility = Visibility.Visible
                End If
                ' Circular uses only diameter and centroid, so span, holes and plate height are
                ' hidden.
                OrInputGrid.Rows(4).Visible = False  ' span
                OrInputGrid.Rows(5).Visible = False 'holes  
                OrInputGrid.Rows(6).Visible = False 'orifice ht
                OrInputGrid.RowHeaders(7, 0) = "Centroid Elevation (" & UnitFeet & ") "
                If OrElev(OrNo) > 0 Then
                    OrInputGrid(7, 0) = Format(OrElev(OrNo), UnitFormat)
                Else
                    OrInputGrid(7, 0) = ""
                End If
                ' Visibility persists between calls, so the tailwater rows that the plate case
                ' hides must be shown again here.
                OrInputGrid.Rows(13).Visible = True  'show group row
                OrInputGrid.Rows(14).Visible = True  'show tw row

            Case 2 'RECTANGULAR
                ' Rectangular reuses OrDia as the rise and adds OrSpan for the span row.
                OrInputGrid.RowHeaders(3, 0) = "Rise (" & UnitIn & ") "
                If OrDia(OrNo) > 0 Then
                    OrInputGrid(3, 0) = Format(OrDia(OrNo), UnitFormatB)
                Else
                    OrInputGrid(3, 0) = ""
                End If
                If My.Settings.IsReg = False Then
                    If GoMetric = True Then OrDia(OrNo) = 150 Else OrDia(OrNo) = 6
                    OrInputGrid(3, 0) = Format(OrDia(OrNo), InchmmFormat) & "*"
                    OrTvLabel.Visibility = Visibility.Visible
                End If
                OrInputGrid.Rows(4).Visible = True   'span
                If OrSpan(OrNo) > 0 Then
                    OrInputGrid(4, 0) = Format(OrSpan(OrNo), UnitFormatB)
                Else
                    OrInputGrid(4, 0) = ""
                End If
                OrInputGrid.Rows(5).Visible = False 'holes
                OrInputGrid.Rows(6).Visible = False 'orifice ht
                OrInputGrid.RowHeaders(7, 0) = "Centroid Elevation (" & UnitFeet & ") "
                If OrElev(OrNo) > 0 Then
                    OrInputGrid(7, 0) = Format(OrElev(OrNo), UnitFormat)
                Else
                    OrInputGrid(7, 0) = ""
                End If

                OrInputGrid.Rows(13).Visible = True 'show group row
                OrInputGrid.Rows(14).Visible = True  'show tw row

            ' Plate uses hole count and plate height, relabels row 7 as invert elevation, and
            ' drops tailwater.
            Case 3 ' orifice PLATE
                OrInputGrid.RowHeaders(3, 0) = "Diameter (" & UnitIn & ") "
                If OrDia(OrNo) > 0 Then
                    OrInputGrid(3, 0) = Format(OrDia(OrNo), UnitFormatB)
                Else
                    OrInputGrid(3, 0) = ""
                End If
                OrInputGrid.Rows(4).Visible = False
                OrInputGrid.Rows(5).Visible = True
                If OrHoles(OrNo) > 0 Then
                    OrInputGrid(5, 0) = Format(OrHoles(OrNo), "0")
                Else
                    OrInputGrid(5, 0) = ""
                End If
                OrInputGrid.Rows(6).Visible = True
                If OrHt(OrNo) > 0 Then
                    OrInputGrid(6, 0) = Format(OrHt(OrNo), UnitFormat)
                Else
                    OrInputGrid(6, 0) = ""
                End If
                OrInputGrid.RowHeaders(7, 0) = "Invert Elevation (" & UnitFeet & ") "
                If OrElev(OrNo) > 0 Then
                    OrInputGrid(7, 0) = Format(OrElev(OrNo), UnitFormat)
                Else
                    OrInputGrid(7, 0) = ""
                End If
                ' This clears the stored tailwater, not just the display, so the tailwater cell
                ' below falls to "Optional".
                OrTw(OrNo) = 0
                OrInputGrid.Rows(13).Visible = False
                OrInputGrid.Rows(14).Visible = False
        End Select

        ' Max headwater and coefficient apply to every type, so they are filled after the type
        ' switch.
        If OrMaxHd(OrNo) > 0 Then
            OrInputGrid(8, 0) = Format(OrMaxHd(OrNo), UnitFormat)
        Else
            OrInputGrid(8, 0) = ""
        End If

        ' A positive coefficient is shown as stored; zero shows the default OrificeCoefficient
        ' without writing it to the array; a negative value leaves whatever the cell already held.
        If OrCoeff(OrNo) > 0 Then
            OrInputGrid(9, 0) = Format(OrCoeff(OrNo), UnitFormat)
        Else
            If OrCoeff(OrNo) = 0 Then OrInputGrid(9, 0) = Format(OrificeCoefficient, UnitFormat)
        End If

        OrMethodcmb.SelectedIndex = OrMethod(OrNo)
        ' Row 12 is made editable first because only the user-defined case turns it read-only for
        ' its button.
        OrInputGrid.Rows(12).IsReadOnly = False
        Select Case OrMethod(OrNo)
            Case 0
                OrInputGrid.RowHeaders(12, 0) = "No. Increments "
                OrInputGrid(12, 0) = Format(OrQIncr(OrNo), "0")
                ' Fewer than 1 increment displays "10", but OrQIncr itself is left unchanged.
                If OrQIncr(OrNo) < 1 Then OrInputGrid(12, 0) = "10"
            Case 1
                OrInputGrid.RowHeaders(12, 0) = "Q (" & UnitQ & ") "
                ' With no minimum Q stored and a positive peak on hydrograph HyNo, both min and
                ' max take that peak. For example, a peak of 25 on hydrograph 2 displays the
                ' formatted 25 followed by " - Hydrograph 2".
                If OrQMin(OrNo) = 0 And Qpk(HyNo) > 0 Then
                    OrQMax(OrNo) = Qpk(HyNo)
                    OrQMin(OrNo) = Qpk(HyNo)
                    OrInputGrid(12, 0) = Format(OrQMax(OrNo), UnitFormat) & " - Hydrograph " & HyNo.ToString
                Else
                    OrInputGrid(12, 0) = Format(OrQMax(OrNo), UnitFormat)
                End If
            Case 2  ' define q at various headwaters
                OrInputGrid.RowHeaders(12, 0) = "Head (" & UnitFeet & ") "
                OrInputGrid(12, 0) = Format(OrKnownD(OrNo), UnitFormat)

            Case 3 ' user defined
                OrInputGrid.RowHeaders(12, 0) = "Discharge Table"
                ' A new button is created on each refresh and replaces the previous OrUserDefQ
                ' reference.
                OrUserDefQ = New Button
                OrUserDefQ.Margin = New Thickness(-2, 1.5, -2, 1.5)
                OrUserDefQ.Padding = New Thickness(5, 0, 0, 1)
                OrUserDefQ.IsTabStop = False
                OrUserDefQ.VerticalContentAlignment = VerticalAlignment.Top
                OrUserDefQ.Content = "Define..."
                OrInputGrid(12, 0) = OrUserDefQ
                ' The row turns read-only so the button, not a text editor, occupies the cell.
                OrInputGrid.Rows(12).IsReadOnly = True
        End Select

        ' Zero tailwater shows the prompt "Optional" instead of a number.
        If OrTw(OrNo) > 0 Then
            OrInputGrid(14, 0) = Format(OrTw(OrNo), UnitFormat)
        Else
            OrInputGrid(14, 0) = "Optional"
        End If

        ' After the refresh, the orifice list is rebuilt and the entry for this orifice is
        ' selected, converting the 1-based OrNo to the 0-based list index.
        OrInputGrid.Select(0, 0, False)
        UpdateOrList()
        OrList.SelectedIndex = OrNo - 1

    End Sub

    ''' <summary>
    ''' Builds one two-line entry per slot from 1 to Max. A named slot shows its number and name,
    ''' then the shape with a size in brackets. An unnamed slot shows only its number and shape. For
    ''' example, slot 2 named "Pond", circular, 12 diameter, gives "2 - Pond" then the shape text
    ''' and " (12 &lt;UnitIn&gt; dia)" with 12 formatted by UnitFormatB.
    ''' </summary>
    Public Sub UpdateOrList()
        Dim orItems As New ArrayList
        Dim line As String
        Dim units As String = " ("
        orItems.Clear()
        For SharedIndex = 1 To Max
            If OrId(SharedIndex) <> "" Then
                ' The size text is reset for each slot so one slot's dimensions never leak into
                ' the next.
                units = " ("
                line = Format(SharedIndex, "#0") & " - " & OrId(SharedIndex) & vbCr
                Select Case OrType(SharedIndex)
                    Case 1
                        units += Format(OrDia(SharedIndex), UnitFormatB) & " " & UnitIn & " dia)"
                        ' A zero diameter drops the size text, so the entry never reads "(0 ...
                        ' dia)".
                        If OrDia(SharedIndex) = 0 Then units = ""
                    Case 2
                        units += Format(OrDia(SharedIndex), UnitFormatB)
                        units += " x " & Format(OrSpan(SharedIndex), UnitFormatB) & " " & UnitIn & ")"
                        ' Rectangular needs both rise and span; either one being zero drops the
                        ' size text.
                        If OrDia(SharedIndex) = 0 Or OrSpan(SharedIndex) = 0 Then units = ""
                    Case 3
                        units += Format(OrHoles(SharedIndex), "0") & " @ " & Format(OrDia(SharedIndex), UnitFormatB) & " " & UnitIn & " dia)"
                        If OrDia(SharedIndex) = 0 Then units = ""
                    Case Else
                        units = ""
                End Select
                line += "      " & Orifice.GetOrShape(OrType(SharedIndex)) & units
            Else
                ' Unnamed slots still list the shape from OrType, so a slot can show a type
                ' without a name.
                line = Format(SharedIndex, "0") & " -" & vbCr & " " & Orifice.GetOrShape(OrType(SharedIndex))
            End If
            orItems.Add(line)
        Next

        ' A fresh ArrayList is assigned each time, because replacing ItemsSource is what makes the
        ' list redraw its entries.
        OrList.ItemsSource = orItems
    End Sub
#End Region
#Region "ORIFICE OUTPUT ==========================================================================================================="

    ''' <summary>
    ''' Prepares an empty, read-only results table with NPointsOr(OrNo) + 1 rows, e.g. 10 points
    ''' give 11 rows; it sets headers and widths but writes no data.
    ''' </summary>
    Public Sub SetupOrifOutputGrid()
        Dim TotRow As Integer

        OrOutputGrid.Rows.Clear()
        TotRow = NPointsOr(OrNo) + 1

        For SharedIndex = 1 To TotRow
            OrOutputGrid.Rows.Add(New Row())
        Next
        OrOutputGrid.ColumnHeaders.Rows(0).AllowMerging = True
        OrOutputGrid.Marquee.StrokeThickness = 1

        ' formatting
        OrOutputGrid.IsReadOnly = True

        With OrOutputGrid
            .ColumnHeaders.Rows(0).Height = "22"
            ' Merging lets the two adjacent "Discharge" captions in columns 0 and 1 join into one
            ' header spanning the description and flow columns.
            .ColumnHeaders.Rows(0).AllowMerging = True
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Discharge"
            .ColumnHeaders(0, 1) = "Discharge"
            .ColumnHeaders(0, 2) = "Head"
            .ColumnHeaders(0, 3) = "Velocity"
            .ColumnHeaders(0, 4) = "Vel Head"
            .ColumnHeaders(0, 5) = "WS Elev"
            ' The second header row holds the unit labels, so changing units requires calling this
            ' again to relabel.
            .ColumnHeaders.Rows(1).Height = "22"
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(1, 0) = "Descr"
            .ColumnHeaders(1, 1) = "(" & UnitQ & ")"
            .ColumnHeaders(1, 2) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 3) = "(" & UnitVel & ")"
            .ColumnHeaders(1, 4) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 5) = "(" & UnitFeet & ")"
            ' Every column starts 75 wide and centred. Column 5 is then widened to 100, and the
            ' last column is set to star width, which wins if it is column 5.
            For SharedIndex = 0 To OrOutputGrid.Columns.Count - 1
                .Columns(SharedIndex).Width = New GridLength(75)
                .Columns(SharedIndex).HorizontalAlignment = HorizontalAlignment.Center
            Next
        End With
        OrOutputGrid.Columns(5).Width = New GridLength(100)
        Dim i As Integer = OrOutputGrid.Columns.Count - 1
        OrOutputGrid.Columns(i).MinWidth = 10
        OrOutputGrid.Columns(i).Width = New GridLength(1, GridUnitType.Star)

    End Sub

#End Region

End Class
