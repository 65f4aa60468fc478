' Builds and refreshes a one-column property grid for the current channel, reading and writing
' per-channel arrays indexed by ChannelNumber. SetupChannelInputGrid lays out a fixed set of
' fifteen rows once, puts two combo boxes into cells, and then calls UpdateChInputGrid.
' UpdateChInputGrid copies the selected channel's stored values into cells and shows or relabels
' rows according to section type and discharge method. It then rebuilds the channel list through
' UpdateChList and reselects the channel there. Choosing a different section type in the shape
' combo resets dependent geometry, output points and station-elevation data, then redraws
' everything in a fixed order.
Imports System.Xml.Serialization
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports System.Windows.Media
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Channels"

    Public Sub SetupChannelInputGrid()
        ' ChannelNumber is a 1-based channel index; a value of zero or less is forced to 1 so the
        ' header label, array lookups and the later ChlList.SelectedIndex = ChannelNumber - 1 stay
        ' in range.
        If ChannelNumber <= 0 Then ChannelNumber = 1
        With ChInputGrid.RowHeaders
            .Columns(0).Width = New GridLength(140)
            CType(.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = System.Windows.HorizontalAlignment.Right
        End With

        With ChInputGrid
            .Columns(0).Width = New GridLength(180)
            CType(.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = System.Windows.HorizontalAlignment.Left
        End With
        ChInputGrid.Marquee.StrokeThickness = 1 'thicker border around selection


        With ChInputGrid.ColumnHeaders
            .Rows(0).Height = "25"
            CType(.Rows(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = System.Windows.HorizontalAlignment.Center
            CType(.Rows(0), C1.WPF.FlexGrid.RowCol).FontFamily = New FontFamily("Arial Bold")
            ' The single column header shows the channel number, e.g. channel 3 displays "3".
            .Item(0, 0) = Format(ChannelNumber, "#0")
        End With

        'set headers
        ChInputGrid.TopLeftCells.Item(0, 0) = "Channel Number "
        CType(ChInputGrid.TopLeftCells.Columns(0), C1.WPF.FlexGrid.RowCol).HeaderHorizontalAlignment = System.Windows.HorizontalAlignment.Right
        CType(ChInputGrid.TopLeftCells.Columns(0), C1.WPF.FlexGrid.RowCol).HeaderFontFamily = New FontFamily("Arial Bold")

        ' Clearing first means a repeated setup does not stack extra rows; every later row index
        ' depends on the exact order of the Add calls below.
        ChInputGrid.Rows.Clear()
        ChInputGrid.Visibility = Windows.Visibility.Visible

        ChInputGrid.CellFactory = New MyCellFactory()
        ' Row layout by index: 0 name, 1 "Channel" group caption, 2 section type, 3 bottom width,
        ' 4 and 5 side slopes, 6 depth, 7 invert, 8 slope, 9 Manning's n, 10 "Discharge" group
        ' caption, 11 method, 12 method-specific value, 13 and 14 rational-method inputs.
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        ChInputGrid.Rows.Add(New C1.WPF.FlexGrid.Row)

        With ChInputGrid
            CType(.Columns(0), C1.WPF.FlexGrid.RowCol).HorizontalAlignment = System.Windows.HorizontalAlignment.Left
            CType(.Columns(0), C1.WPF.FlexGrid.RowCol).IsReadOnly = False

            .RowHeaders(0, 0) = "Name "

            .RowHeaders(2, 0) = "Section Type "
            .RowHeaders(3, 0) = "Bottom Width (" + UnitFeet + ") "
            .RowHeaders(4, 0) = "Side Slope Left, z:1 "
            .RowHeaders(5, 0) = "Side Slope Right, z:1 "
            .RowHeaders(6, 0) = "Total Depth (" + UnitFeet + ") "
            .RowHeaders(7, 0) = "Invert Elevation (" + UnitFeet + ") "
            .RowHeaders(8, 0) = "Slope (%) "
            .RowHeaders(9, 0) = "Manning's n-value "

            .RowHeaders(11, 0) = "Discharge Method "
            .RowHeaders(12, 0) = "No. Increments "

        End With

        ChInputGrid.Item(1, 0) = "Channel"
        ' The two group rows only carry captions, so they are locked against editing.
        CType(ChInputGrid.Rows(1), C1.WPF.FlexGrid.RowCol).IsReadOnly = True
        ChInputGrid.Item(10, 0) = "Discharge"
        CType(ChInputGrid.Rows(10), C1.WPF.FlexGrid.RowCol).IsReadOnly = True

        ' Item order matters: the combo's index is stored directly as ChType, so 0 rectangular, 1
        ' trapezoidal, 2 triangular and 3 user-defined must match the Select Case branches
        ' elsewhere.
        ChShape = New Windows.Controls.ComboBox
        ChShape.Margin = New Thickness(-2, 1.5, -2, 1.5)
        ChShape.Padding = New Thickness(5, 2, 0, 0)
        ChShape.IsTabStop = False
        ChShape.Background = ChInputGrid.Background
        ChShape.Items.Add("Rectangular")
        ChShape.Items.Add("Trapezoidal")
        ChShape.Items.Add("Triangular")
        ChShape.Items.Add("User-defined")
        ChShape.SelectedIndex = 0
        ChInputGrid.Item(2, 0) = ChShape
        ' The cell holds a live control, so the row is locked to keep the grid's own text editing
        ' off that cell.
        CType(ChInputGrid.Rows(2), C1.WPF.FlexGrid.RowCol).IsReadOnly = True

        ChMethodcmb = New Windows.Controls.ComboBox
        ChMethodcmb.Margin = New Thickness(-2, 1.5, -2, 1.5)
        ChMethodcmb.Padding = New Thickness(5, 2, 0, 0)
        ChMethodcmb.IsTabStop = False
        ChMethodcmb.Background = ChInputGrid.Background
        ' Index order is stored as ChMethod and drives the discharge Select Case in
        ' UpdateChInputGrid, values 0 through 4.
        ChMethodcmb.Items.Add("Q vs Depth")
        ChMethodcmb.Items.Add("Known Q")
        ChMethodcmb.Items.Add("Known Depth")
        ChMethodcmb.Items.Add("User-defined")
        ChMethodcmb.Items.Add("Rational Method")
        ChMethodcmb.SelectedIndex = 0
        ChInputGrid.Item(11, 0) = ChMethodcmb
        CType(ChInputGrid.Rows(11), C1.WPF.FlexGrid.RowCol).IsReadOnly = True

        ' The last column takes all remaining width as a star size; MinWidth 1 keeps it from
        ' collapsing to nothing.
        ChInputGrid.Columns(ChInputGrid.Columns.Count - 1).MinWidth = 1
        ChInputGrid.Columns(ChInputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

        UpdateChInputGrid()
        ChInputGrid.Select(0, 0, False)
    End Sub

    Public Sub UpdateChInputGrid()
        With ChInputGrid
            .ColumnHeaders.Item(0, 0) = Format(ChannelNumber, "#0")
            .Item(0, 0) = ChannelId(ChannelNumber)
            ' Setting SelectedIndex in code does not raise DropDownClosed, so showing a channel's
            ' type here does not trigger the reset in ChShape_DropDownClosed.
            ChShape.SelectedIndex = ChType(ChannelNumber)

            ' Row visibility follows the shape: rectangular hides both side slopes, triangular
            ' hides bottom width, and user-defined swaps row 3 for a Define button and hides rows
            ' 4 to 7 and 9.
            Select Case ChType(ChannelNumber)
                Case 0 'rect
                    .RowHeaders.Item(3, 0) = "Bottom Width (" + UnitFeet + ") "
                    .RowHeaders.Item(6, 0) = "Total Depth (" + UnitFeet + ") "
                    CType(.Rows(3), C1.WPF.FlexGrid.RowCol).Visible = True

                    ' Zero or negative stored values are shown as an empty cell rather than "0", a
                    ' pattern repeated for most numeric rows.
                    If ChBWidth(ChannelNumber) > 0 Then
                        .Item(3, 0) = Format(ChBWidth(ChannelNumber), UnitFormat)
                    Else
                        .Item(3, 0) = ""
                    End If
                    CType(.Rows(4), C1.WPF.FlexGrid.RowCol).Visible = False
                    CType(.Rows(5), C1.WPF.FlexGrid.RowCol).Visible = False

                    CType(.Rows(6), C1.WPF.FlexGrid.RowCol).Visible = True
                    CType(.Rows(7), C1.WPF.FlexGrid.RowCol).Visible = True

                    CType(.Rows(9), C1.WPF.FlexGrid.RowCol).Visible = True

                    If ChDepthDia(ChannelNumber) > 0 Then
                        .Item(6, 0) = Format(ChDepthDia(ChannelNumber), UnitFormat)
                    Else
                        .Item(6, 0) = ""
                    End If

                    CType(.Rows(7), C1.WPF.FlexGrid.RowCol).IsReadOnly = False

                Case 1 'trap
                    .RowHeaders.Item(3, 0) = "Bottom Width (" + UnitFeet + ") "
                    .RowHeaders.Item(6, 0) = "Total Depth (" + UnitFeet + ") "
                    CType(.Rows(6), C1.WPF.FlexGrid.RowCol).Visible = True
                    CType(.Rows(7), C1.WPF.FlexGrid.RowCol).Visible = True

                    CType(.Rows(3), C1.WPF.FlexGrid.RowCol).Visible = True

                    If ChBWidth(ChannelNumber) > 0 Then
                        .Item(3, 0) = Format(ChBWidth(ChannelNumber), UnitFormat)
                    Else
                        .Item(3, 0) = ""
                    End If
                    CType(.Rows(4), C1.WPF.FlexGrid.RowCol).Visible = True
                    CType(.Rows(5), C1.WPF.FlexGrid.RowCol).Visible = True
                    If SideSlopeL(ChannelNumber) > 0 Then
                        ' Side slopes use "0.0#", so 3 shows as "3.0" and 2.5 as "2.5".
                        .Item(4, 0) = Format(SideSlopeL(ChannelNumber), "0.0#")
                    Else
                        .Item(4, 0) = ""
                    End If
                    If SideSlopeR(ChannelNumber) > 0 Then
                        .Item(5, 0) = Format(SideSlopeR(ChannelNumber), "0.0#")
                    Else
                        .Item(5, 0) = ""
                    End If

                    If ChDepthDia(ChannelNumber) > 0 Then
                        .Item(6, 0) = Format(ChDepthDia(ChannelNumber), UnitFormat)
                    Else
                        .Item(6, 0) = ""
                    End If

                    CType(.Rows(6), C1.WPF.FlexGrid.RowCol).Visible = True
                    CType(.Rows(7), C1.WPF.FlexGrid.RowCol).Visible = True
                    CType(.Rows(7), C1.WPF.FlexGrid.RowCol).IsReadOnly = False
                    CType(.Rows(9), C1.WPF.FlexGrid.RowCol).Visible = True

                Case 2 'triang
                    .RowHeaders.Item(3, 0) = "Bottom Width (" + UnitFeet + ") "
                    .RowHeaders.Item(6, 0) = "Total Depth (" + UnitFeet + ") "
                    CType(.Rows(3), C1.WPF.FlexGrid.RowCol).Visible = False

                    CType(.Rows(4), C1.WPF.FlexGrid.RowCol).Visible = True
                    CType(.Rows(5), C1.WPF.FlexGrid.RowCol).Visible = True
                    CType(.Rows(6), C1.WPF.FlexGrid.RowCol).Visible = True
                    CType(.Rows(7), C1.WPF.FlexGrid.RowCol).Visible = True

                    If SideSlopeL(ChannelNumber) > 0 Then
                        .Item(4, 0) = Format(SideSlopeL(ChannelNumber), "0.0#")
                    Else
                        .Item(4, 0) = ""
                    End If
                    If SideSlopeR(ChannelNumber) > 0 Then
                        .Item(5, 0) = Format(SideSlopeR(ChannelNumber), "0.0#")
                    Else
                        .Item(5, 0) = ""
                    End If

                    If ChDepthDia(ChannelNumber) > 0 Then
                        .Item(6, 0) = Format(ChDepthDia(ChannelNumber), UnitFormat)
                    Else
                        .Item(6, 0) = ""
                    End If

                    CType(.Rows(7), C1.WPF.FlexGrid.RowCol).IsReadOnly = False
                    CType(.Rows(9), C1.WPF.FlexGrid.RowCol).Visible = True

                Case 3 'user-defined

                    CType(.Rows(3), C1.WPF.FlexGrid.RowCol).Visible = True
                    .RowHeaders.Item(3, 0) = "Station-Elev Data "
                    .RowHeaders.Item(6, 0) = "Total Depth (" + UnitFeet + ") "
                    ' A new button is created on every refresh of a user-defined channel and
                    ' placed in the bottom-width row, which is relabeled for station-elevation
                    ' data.
                    ChStaEl = New Windows.Controls.Button
                    ChStaEl.Margin = New Thickness(-2, 1.5, -2, 1.5)
                    ChStaEl.Padding = New Thickness(5, 0, 0, 1)
                    ChStaEl.IsTabStop = False
                    ChStaEl.VerticalContentAlignment = VerticalAlignment.Top
                    ChStaEl.Content = "Define"
                    .Item(3, 0) = ChStaEl

                    CType(.Rows(4), C1.WPF.FlexGrid.RowCol).Visible = False
                    CType(.Rows(5), C1.WPF.FlexGrid.RowCol).Visible = False
                    CType(.Rows(6), C1.WPF.FlexGrid.RowCol).Visible = False
                    CType(.Rows(7), C1.WPF.FlexGrid.RowCol).Visible = False

                    ' Invert elevation is locked only for user-defined sections; the other three
                    ' branches set it editable again, so switching back restores editing.
                    CType(.Rows(7), C1.WPF.FlexGrid.RowCol).IsReadOnly = True

                    CType(.Rows(9), C1.WPF.FlexGrid.RowCol).Visible = False

            End Select

            ' An invert elevation above 10000 is overwritten in the stored array, not just hidden,
            ' e.g. 12000 becomes 0 and then displays as blank.
            If ChInvEl(ChannelNumber) > 10000 Then
                ChInvEl(ChannelNumber) = 0
            End If
            If ChInvEl(ChannelNumber) > 0 Then
                .Item(7, 0) = Format(ChInvEl(ChannelNumber), UnitFormat)
            Else
                .Item(7, 0) = ""
            End If

            If ChSlinv(ChannelNumber) > 0 Then 'slope 
                .Item(8, 0) = Format(ChSlinv(ChannelNumber), UnitFormat)
            Else
                .Item(8, 0) = ""
            End If

            ' For user-defined sections the n-value cell always shows fixed text, whatever value
            ' is stored.
            If ChannelManningN(ChannelNumber) > 0 And ChType(ChannelNumber) <> 3 Then
                .Item(9, 0) = Format(ChannelManningN(ChannelNumber), "0.000")
            ElseIf ChType(ChannelNumber) = 3 Then
                .Item(9, 0) = "See Station-Elev Data"
            Else
                .Item(9, 0) = ""
            End If

            ChMethodcmb.SelectedIndex = ChMethod(ChannelNumber)
            ' Row 12 is unlocked and rows 13 and 14 hidden before the method switch, so only
            ' method 3 relocks row 12 and only method 4 shows the extra rows.
            CType(.Rows(12), C1.WPF.FlexGrid.RowCol).IsReadOnly = False
            CType(.Rows(13), C1.WPF.FlexGrid.RowCol).Visible = False
            CType(.Rows(14), C1.WPF.FlexGrid.RowCol).Visible = False

            Select Case ChMethod(ChannelNumber)
                Case 0 'auto
                    .RowHeaders.Item(12, 0) = "No. Increments "

                    ' An increment count below 1 displays as "10", e.g. stored 0 shows "10", but
                    ' the stored array keeps 0.
                    .Item(12, 0) = Format(ChQIncr(ChannelNumber), "0")
                    If ChQIncr(ChannelNumber) < 1 Then
                        .Item(12, 0) = "10"
                    End If

                Case 1 'Qmax
                    .RowHeaders.Item(12, 0) = "Q (" + UnitQ + ") "
                    ' Unlike the geometry rows, a zero Q is formatted and shown rather than
                    ' blanked.
                    .Item(12, 0) = Format(ChQMax(ChannelNumber), UnitFormat)

                Case 2 'known depth
                    .RowHeaders.Item(12, 0) = "Depth (" + UnitFeet + ") "
                    .Item(12, 0) = Format(ChKnownD(ChannelNumber), UnitFormat)

                Case 3 'user defined
                    .RowHeaders.Item(12, 0) = "Discharge Table"

                    ChUserDefQ = New Windows.Controls.Button
                    ChUserDefQ.Margin = New Thickness(-2, 1.5, -2, 1.5)
                    ChUserDefQ.Padding = New Thickness(5, 0, 0, 1)
                    ChUserDefQ.IsTabStop = False
                    ChUserDefQ.VerticalContentAlignment = VerticalAlignment.Top
                    ChUserDefQ.Content = "Define..."
                    .Item(12, 0) = ChUserDefQ

                    CType(.Rows(12), C1.WPF.FlexGrid.RowCol).IsReadOnly = True

                ' Rational method reuses row 12 for drainage area and reveals rows 13 and 14 for
                ' runoff coefficient and time of concentration.
                Case 4
                    CType(.Rows(13), C1.WPF.FlexGrid.RowCol).Visible = True
                    CType(.Rows(14), C1.WPF.FlexGrid.RowCol).Visible = True
                    .RowHeaders.Item(12, 0) = "Drainage Area (" + UnitAcre + ") "
                    If DAreaCh(ChannelNumber) > 0 Then
                        .Item(12, 0) = Format(DAreaCh(ChannelNumber), UnitFormat)
                    Else
                        .Item(12, 0) = ""
                    End If

                    .RowHeaders.Item(13, 0) = "Runoff Coeff (C) "
                    If ChannelRunoffCoefficient(ChannelNumber) > 0 Then
                        .Item(13, 0) = Format(ChannelRunoffCoefficient(ChannelNumber), "0.00")
                    Else
                        .Item(13, 0) = ""
                    End If
                    .RowHeaders.Item(14, 0) = "Tc (min) "
                    If ChannelTimeOfConcentration(ChannelNumber) > 0 Then
                        .Item(14, 0) = Format(ChannelTimeOfConcentration(ChannelNumber), "0.0")
                    Else
                        .Item(14, 0) = ""
                    End If

            End Select

        End With
        ChInputGrid.Select(0, 0, False)
        ' The list is rebuilt after any change, and because its ItemsSource is replaced, the
        ' selection is set again afterwards; position is ChannelNumber - 1, since list entries
        ' start at slot 1.
        UpdateChList()
        ChlList.SelectedIndex = ChannelNumber - 1
    End Sub

    Public Sub UpdateChList()
        Dim ChIdArray As New System.Collections.ArrayList
        ChIdArray.Clear()
        Dim ChStr As String
        ' One entry is made for every slot from 1 to Max, used or not, so list position always
        ' matches channel number minus one.
        For ItemIndex = 1 To Max
            If ChannelId(ItemIndex) <> "" Then
                ' Used slots get two lines separated by a carriage return, e.g. "3 - Ditch A"
                ' followed by the indented shape name; empty slots show only the number and a
                ' dash.
                ChStr = Format(ItemIndex, "#0") + " - " + ChannelId(ItemIndex) + Chr(13)
                ChStr = ChStr + "      " + Channel.GetChShape(ChType(ItemIndex))
            Else
                ChStr = Format(ItemIndex, "0") + " -" + Chr(13) + " "
            End If
            ChIdArray.Add(ChStr)
        Next
        ChlList.ItemsSource = ChIdArray
    End Sub

    Private Sub ChShape_DropDownClosed(sender As Object, e As EventArgs) Handles ChShape.DropDownClosed
        ' Closing the dropdown without picking a different type returns early, so reopening the
        ' combo does not wipe the channel's data.
        If ChType(ChannelNumber) = ChShape.SelectedIndex Then
            Exit Sub
        Else
            ChType(ChannelNumber) = ChShape.SelectedIndex
        End If

        Select Case ChType(ChannelNumber)
            Case 2, 3
                ChBWidth(ChannelNumber) = 0
        End Select

        ' Rectangular channels drop any side slopes; triangular and user-defined drop bottom
        ' width; trapezoidal keeps every geometry value.
        Select Case ChType(ChannelNumber)
            Case 0 'rect
                SideSlopeL(ChannelNumber) = 0
                SideSlopeR(ChannelNumber) = 0
            Case 2, 3 'triang, user-def
                ChBWidth(ChannelNumber) = 0
        End Select

        ' Results for this channel are marked stale before the grids are refreshed.
        ChCurrentCalc(ChannelNumber) = False
        UpdateChInputGrid()

        ' The computed point count is zeroed before the output grid is redrawn, so the output grid
        ' shows no rows from the old shape.
        NPointsCh(ChannelNumber) = 0
        UpdateChOutputGrid()

        ' Station-elevation pairs for slots 1 to MaxUserPts are zeroed on every type change,
        ' including a change to user-defined, so a fresh table starts empty.
        For ItemIndex = 1 To MaxUserPts
            StationElevation(ItemIndex, 0, ChannelNumber) = 0
            StationElevation(ItemIndex, 1, ChannelNumber) = 0
        Next
        PlotDirectorCh()
        UpdateChList()

        ' Focus moves to the first geometry row that is visible: row 4 for triangular, because its
        ' bottom-width row 3 is hidden, and row 3 for the other shapes.
        Select Case ChType(ChannelNumber)
            Case 0
                ChInputGrid.Select(3, 0, False)
            Case 1
                ChInputGrid.Select(3, 0, False)
            Case 2
                ChInputGrid.Select(4, 0, False)
            Case 3
                ChInputGrid.Select(3, 0, False)
        End Select
    End Sub


#End Region

End Class
