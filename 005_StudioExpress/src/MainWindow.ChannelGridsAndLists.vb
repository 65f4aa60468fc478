' Fills the channel tab's input grid from per-channel arrays indexed by ChNo, rebuilds the
' channel, weir and hydrology list boxes, and lays out the channel output grid. UpdateChInputGrid
' picks row visibility, headers and cell text by channel type and calculation method, then calls
' UpdateChList and reselects the current channel so list and grid stay in step. The arrays are
' shared state: most are only read here, but ChInvEl, ChSlinv, ChQMin and ChQMax can be
' overwritten while the grid is filled. Every list has one entry per slot 1 to Max, so a list
' index is the slot number minus 1.
Imports System.Windows
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports C1.WPF.C1Chart
Imports C1.WPF.C1Chart.Extended

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region " Declarations "

    ' Channel tab controls

#End Region

#Region " Update Lists and Grids  "

    ''' <summary>
    ''' Grid rows used here: 3 is width, span or the station-elevation button; 4 and 5 are left and
    ''' right side slopes; 6 is depth, diameter or rise; 7 is invert elevation; 8 is slope; 9 is the
    ''' n value; 12 depends on the method. Stored values of zero or less show as blank cells.
    ''' </summary>
    Sub UpdateChInputGrid()

        ChInputGrid.ColumnHeaders(0, 0) = Format(ChNo, "#0")
        ChInputGrid(0, 0) = ChId(ChNo)

        ChShape.SelectedIndex = ChType(ChNo)

        ' All groups are expanded first because type 0 collapses them; without this, a channel
        ' shown after a type 0 channel would keep its groups collapsed.
        For Each Row As GroupRow In ChInputGrid.Rows.OfType(Of GroupRow)()
            Row.IsCollapsed = False
        Next

        Select Case ChType(ChNo)
            ' Types 1 and 5 share one layout with the side slope rows hidden; only the row 3
            ' header differs between them.
            Case 1, 5
                If ChType(ChNo) = 5 Then
                    ChInputGrid.RowHeaders(3, 0) = "Top Width (" & UnitFeet & ") "
                Else
                    ChInputGrid.RowHeaders(3, 0) = "Bottom Width (" & UnitFeet & ") "
                End If
                ChInputGrid.RowHeaders(6, 0) = "Total Depth (" & UnitFeet & ") "
                ChInputGrid.Rows(3).Visible = True
                ' A width of 0 leaves the cell empty rather than showing a formatted zero.
                If ChBWidth(ChNo) > 0 Then ChInputGrid(3, 0) = Format(ChBWidth(ChNo), UnitFormat) Else ChInputGrid(3, 0) = ""
                ChInputGrid.Rows(4).Visible = False
                ChInputGrid.Rows(5).Visible = False
                ChInputGrid.Rows(6).Visible = True
                ChInputGrid.Rows(7).Visible = True
                ChInputGrid.Rows(9).Visible = True
                If ChDepthDia(ChNo) > 0 Then ChInputGrid(6, 0) = Format(ChDepthDia(ChNo), UnitFormat) Else ChInputGrid(6, 0) = ""
                ChInputGrid.Rows(7).IsReadOnly = False
            ' Type 2 shows the width and both side slopes.
            Case 2
                ChInputGrid.RowHeaders(3, 0) = "Bottom Width (" & UnitFeet & ") "
                ChInputGrid.RowHeaders(6, 0) = "Total Depth (" & UnitFeet & ") "
                ChInputGrid.Rows(6).Visible = True
                ChInputGrid.Rows(7).Visible = True

                ChInputGrid.Rows(3).Visible = True
                If ChBWidth(ChNo) > 0 Then ChInputGrid(3, 0) = Format(ChBWidth(ChNo), UnitFormat) Else ChInputGrid(3, 0) = ""
                ChInputGrid.Rows(4).Visible = True
                ChInputGrid.Rows(5).Visible = True
                ' Side slopes use "0.0#", so 2 shows as "2.0" and 1.333 as "1.33".
                If SideSlopeL(ChNo) > 0 Then ChInputGrid(4, 0) = Format(SideSlopeL(ChNo), "0.0#") Else ChInputGrid(4, 0) = ""
                If SideSlopeR(ChNo) > 0 Then ChInputGrid(5, 0) = Format(SideSlopeR(ChNo), "0.0#") Else ChInputGrid(5, 0) = ""
                If ChDepthDia(ChNo) > 0 Then ChInputGrid(6, 0) = Format(ChDepthDia(ChNo), UnitFormat) Else ChInputGrid(6, 0) = ""
                ChInputGrid.Rows(6).Visible = True
                ChInputGrid.Rows(7).Visible = True
                ChInputGrid.Rows(7).IsReadOnly = False
                ChInputGrid.Rows(9).Visible = True
            ' Type 3 hides the width row but shows both side slopes.
            Case 3
                ChInputGrid.RowHeaders(3, 0) = "Bottom Width (" & UnitFeet & ") "
                ChInputGrid.RowHeaders(6, 0) = "Total Depth (" & UnitFeet & ") "
                ChInputGrid.Rows(3).Visible = False
                ChInputGrid.Rows(4).Visible = True
                ChInputGrid.Rows(5).Visible = True
                ChInputGrid.Rows(6).Visible = True
                ChInputGrid.Rows(7).Visible = True

                If SideSlopeL(ChNo) > 0 Then ChInputGrid(4, 0) = Format(SideSlopeL(ChNo), "0.0#") Else ChInputGrid(4, 0) = ""
                If SideSlopeR(ChNo) > 0 Then ChInputGrid(5, 0) = Format(SideSlopeR(ChNo), "0.0#") Else ChInputGrid(5, 0) = ""
                If ChDepthDia(ChNo) > 0 Then ChInputGrid(6, 0) = Format(ChDepthDia(ChNo), UnitFormat) Else ChInputGrid(6, 0) = ""
                ChInputGrid.Rows(7).IsReadOnly = False
                ChInputGrid.Rows(9).Visible = True
            ' Type 4 hides the geometry, invert and n rows and offers a button in row 3 instead of
            ' a typed value; row 7 is made read-only.
            Case 4
                ChInputGrid.Rows(3).Visible = True
                ChInputGrid.RowHeaders(3, 0) = "Station-Elev Data "
                ChInputGrid.RowHeaders(6, 0) = "Total Depth (" & UnitFeet & ") "

                ' A new button is built on every call and stored in StationElevButton, replacing
                ' whatever the cell held before.
                StationElevButton = New System.Windows.Controls.Button
                StationElevButton.Margin = New Thickness(-2, 1.5, -2, 1.5)
                StationElevButton.Padding = New Thickness(5, 0, 0, 1)
                StationElevButton.IsTabStop = False
                StationElevButton.VerticalContentAlignment = VerticalAlignment.Top
                StationElevButton.Content = "Define"
                ChInputGrid(3, 0) = StationElevButton

                ChInputGrid.Rows(4).Visible = False
                ChInputGrid.Rows(5).Visible = False
                ChInputGrid.Rows(6).Visible = False
                ChInputGrid.Rows(7).Visible = False
                ChInputGrid.Rows(7).IsReadOnly = True
                ChInputGrid.Rows(9).Visible = False
            Case 6   ' circular pipe
                ' Diameter is shown in UnitIn with format "0", so 18.4 displays as "18".
                ChInputGrid.RowHeaders(6, 0) = "Diameter (" & UnitIn & ") "
                If ChDepthDia(ChNo) > 0 Then ChInputGrid(6, 0) = Format(ChDepthDia(ChNo), "0") Else ChInputGrid(6, 0) = ""
                ChInputGrid.Rows(3).Visible = False
                ChInputGrid.Rows(4).Visible = False
                ChInputGrid.Rows(5).Visible = False
                ChInputGrid.Rows(6).Visible = True
                ChInputGrid.Rows(7).Visible = True
                ChInputGrid.Rows(9).Visible = True

                ChInputGrid.Rows(7).IsReadOnly = False
            ' Types 7, 8 and 9 show span and rise in UnitIn with "0.#", so 36 displays as "36" and
            ' 29.5 as "29.5".
            Case 7, 8, 9
                ChInputGrid.RowHeaders(3, 0) = "Span (" & UnitIn & ") "
                If ChBWidth(ChNo) > 0 Then ChInputGrid(3, 0) = Format(ChBWidth(ChNo), "0.#") Else ChInputGrid(3, 0) = ""
                ChInputGrid.RowHeaders(6, 0) = "Rise (" & UnitIn & ") "
                If ChDepthDia(ChNo) > 0 Then ChInputGrid(6, 0) = Format(ChDepthDia(ChNo), "0.#") Else ChInputGrid(6, 0) = ""
                ChInputGrid.Rows(3).Visible = True
                ChInputGrid.Rows(4).Visible = False
                ChInputGrid.Rows(5).Visible = False
                ChInputGrid.Rows(6).Visible = True
                ChInputGrid.Rows(7).Visible = True
                ChInputGrid.Rows(9).Visible = True

                ChInputGrid.Rows(7).IsReadOnly = False
            ' Type 0 collapses every group row; row visibility is left unchanged from the channel
            ' shown before.
            Case 0
                For Each Row As GroupRow In ChInputGrid.Rows.OfType(Of GroupRow)()
                    Row.IsCollapsed = True
                Next
        End Select

        ' An invert elevation above 10000 is reset to 0 in the array itself, so the cell below
        ' shows blank and the stored value stays 0.
        If ChInvEl(ChNo) > 10000 Then ChInvEl(ChNo) = 0
        If ChInvEl(ChNo) > 0 Then ChInputGrid(7, 0) = Format(ChInvEl(ChNo), UnitFormat) Else ChInputGrid(7, 0) = ""
        If ChSlinv(ChNo) > 0 Then ChInputGrid(8, 0) = Format(ChSlinv(ChNo), UnitFormat) Else ChInputGrid(8, 0) = ""

        ' When My.Settings.IsReg is false, the stored slope is overwritten with 0.5, shown with a
        ' trailing "*", and ChTvLabel is made visible.
        If Not My.Settings.IsReg Then
            ChSlinv(ChNo) = 0.5
            ChInputGrid(8, 0) = Format(ChSlinv(ChNo), UnitFormat) & "*"
            ChTvLabel.Visibility = System.Windows.Visibility.Visible
        Else
            ChTvLabel.Visibility = System.Windows.Visibility.Collapsed
        End If

        ' The n value shows three decimals, so 0.013 displays as "0.013"; type 4 always gets the
        ' text note, whatever ChNvc holds.
        If ChNvc(ChNo) > 0 And ChType(ChNo) <> 4 Then
            ChInputGrid(9, 0) = Format(ChNvc(ChNo), "0.000")
        ElseIf ChType(ChNo) = 4 Then
            ChInputGrid(9, 0) = "See Station-Elev Data"
        Else
            ChInputGrid(9, 0) = ""
        End If

        ChMethodcmb.SelectedIndex = ChMethod(ChNo)
        ' Row 12 is made editable before the method switch, so only method 3 leaves it read-only.
        ChInputGrid.Rows(12).IsReadOnly = False
        Select Case ChMethod(ChNo)
            Case 0
                ChInputGrid.RowHeaders(12, 0) = "No. Increments "
                ChInputGrid(12, 0) = Format(ChQIncr(ChNo), "0")
                ' A stored increment count below 1 displays "10", but the array value is not
                ' changed.
                If ChQIncr(ChNo) < 1 Then ChInputGrid(12, 0) = "10"
            Case 1
                ChInputGrid.RowHeaders(12, 0) = "Q (" & UnitQ & ") "

                ' handle a blank Q value entry
                If ChQMin(ChNo) = 0 And Qpk(HyNo) > 0 Then
                    ' When no minimum Q is stored and the current hydrograph HyNo has a positive
                    ' peak, both min and max take that peak. For example, with HyNo 2 and Qpk
                    ' 12.5, the cell shows 12.5 formatted with UnitFormat followed by " -
                    ' Hydrograph 2".
                    ChQMax(ChNo) = Qpk(HyNo)
                    ChQMin(ChNo) = Qpk(HyNo)
                    ChInputGrid(12, 0) = Format(ChQMax(ChNo), UnitFormat) & " - Hydrograph " & HyNo.ToString
                Else
                    ChInputGrid(12, 0) = Format(ChQMax(ChNo), UnitFormat)
                End If
            Case 2
                ChInputGrid.RowHeaders(12, 0) = "Depth (" & UnitFeet & ") "
                ChInputGrid(12, 0) = Format(ChKnownD(ChNo), UnitFormat)
            Case 3
                ChInputGrid.RowHeaders(12, 0) = "Discharge Table"
                ' A new button stands in for the discharge table, and the row is made read-only so
                ' the cell cannot be edited as text.
                ChUserDefQ = New System.Windows.Controls.Button
                ChUserDefQ.Margin = New Thickness(-2, 1.5, -2, 1.5)
                ChUserDefQ.Padding = New Thickness(5, 0, 0, 1)
                ChUserDefQ.IsTabStop = False
                ChUserDefQ.VerticalContentAlignment = VerticalAlignment.Top
                ChUserDefQ.Content = "Define..."
                ChInputGrid(12, 0) = ChUserDefQ
                ChInputGrid.Rows(12).IsReadOnly = True
        End Select
        ChInputGrid.Select(0, 0, False)
        UpdateChList()
        ' Slot numbers start at 1 while list indices start at 0, so channel 3 is list item 2.
        ChlList.SelectedIndex = ChNo - 1
    End Sub

    ''' <summary>
    ''' Every slot from 1 to Max gets an entry, empty or not, which keeps list positions equal to
    ''' slot numbers. A named slot reads "n - Id" and then the shape on a second, indented line; an
    ''' unnamed slot shows only its number and shape.
    ''' </summary>
    Sub UpdateChList()

        Dim ChList As ArrayList

        ChList = New ArrayList

        ChList.Clear()
        For SharedIndex = 1 To Max
            If ChId(SharedIndex) <> "" Then
                Dim s As String = Format(SharedIndex, "#0") & " - " & ChId(SharedIndex) & vbCr
                s = s & "      " & Channel.GetChShape(ChType(SharedIndex))
                ChList.Add(s)
            Else
                Dim s As String = Format(SharedIndex, "0") & " -" & vbCr & " " & Channel.GetChShape(ChType(SharedIndex))
                ChList.Add(s)
            End If
        Next
        ' A new ArrayList is assigned on each call, so replacing ItemsSource makes the list box
        ' show the rebuilt entries.
        ChlList.ItemsSource = ChList
    End Sub

    ''' <summary>
    ''' Builds the weir list the same way as UpdateChList, using WrId and the shape name from
    ''' WrType.
    ''' </summary>
    Sub UpdateWrList()

        Dim WieList As ArrayList

        WieList = New ArrayList

        WieList.Clear()
        For SharedIndex = 1 To Max
            If WrId(SharedIndex) <> "" Then
                Dim s As String = Format(SharedIndex, "#0") & " - " & WrId(SharedIndex) & vbCr
                s = s & "      " & Global.StudioExpress.Weirs.GetWrShape(WrType(SharedIndex))
                WieList.Add(s)
            Else
                Dim s As String = Format(SharedIndex, "0") & " -" & vbCr & " " & Global.StudioExpress.Weirs.GetWrShape(WrType(SharedIndex))
                WieList.Add(s)
            End If
        Next
        WrList.ItemsSource = WieList
    End Sub

    ''' <summary>
    ''' Each named slot shows its return period with "-Yr". The peak flow is added only when
    ''' HyCurrentCalc is true for that slot, formatted by Hydrology.FormatQ based on the value
    ''' itself. An unnamed slot shows only its number.
    ''' </summary>
    Sub UpdateHydList()

        Dim HydrologyList As ArrayList

        HydrologyList = New ArrayList
        HydrologyList.Clear()

        For SharedIndex = 1 To Max
            If HyId(SharedIndex) <> "" Then
                Dim s As String = Format(SharedIndex, "#0") & " - " & HyId(SharedIndex) & vbCr
                s = s & "      " & Global.StudioExpress.Hydrology.GetReturnPeriod(RtnPd(SharedIndex)) & "-Yr"
                If HyCurrentCalc(SharedIndex) = True Then
                    s = s & ", Qpk = " & Format(Qpk(SharedIndex), Global.StudioExpress.Hydrology.FormatQ(Qpk(SharedIndex))) & " " & UnitQ
                End If
                HydrologyList.Add(s)
            Else
                Dim s As String = Format(SharedIndex, "0") & " -" & vbCr & " "
                HydrologyList.Add(s)
            End If
        Next
        HydList.ItemsSource = HydrologyList
    End Sub

    ''' <summary>
    ''' Builds one row per computed point plus one extra, so NPointsCh of 10 gives 11 rows. It then
    ''' sets two header rows: quantity names on top and units below.
    ''' </summary>
    Sub SetupChOutputGrid()
        ChOutputGrid.Rows.Clear()
        Dim Npts As Integer = NPointsCh(ChNo) + 1
        For SharedIndex = 1 To Npts
            ChOutputGrid.Rows.Add(New Row())
        Next
        ChOutputGrid.ColumnHeaders.Rows(0).AllowMerging = True

        ChOutputGrid.Marquee.StrokeThickness = 1
        ChOutputGrid.IsReadOnly = True

        With Me.ChOutputGrid
            .ColumnHeaders.Rows(0).Height = "22"
            .ColumnHeaders.Rows(0).AllowMerging = True
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center

            ' Columns 0 and 1 share the top header "Discharge" and can merge into one cell over
            ' the "Descr" and units sub-headers.
            .ColumnHeaders(0, 0) = "Discharge"
            .ColumnHeaders(0, 1) = "Discharge"
            .ColumnHeaders(0, 2) = "WS Elev"
            .ColumnHeaders(0, 3) = "Depth"
            .ColumnHeaders(0, 4) = "Area"
            .ColumnHeaders(0, 5) = "Velocity"
            .ColumnHeaders(0, 6) = "Wetted Perim"
            .ColumnHeaders(0, 7) = "Critical Depth"
            .ColumnHeaders(0, 8) = "Top Width"
            .ColumnHeaders(0, 9) = "Vel Head"
            .ColumnHeaders(0, 10) = "Max Shear"

            .ColumnHeaders.Rows(1).Height = "22"
            .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(1, 0) = "Descr"
            .ColumnHeaders(1, 1) = "(" & UnitQ & ")"
            .ColumnHeaders(1, 2) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 3) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 4) = "(" & UnitArea & ")"
            .ColumnHeaders(1, 5) = "(" & UnitVel & ")"
            .ColumnHeaders(1, 6) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 7) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 8) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 9) = "(" & UnitFeet & ")"
            .ColumnHeaders(1, 10) = "(" & UnitPressure & ")"
            For SharedIndex = 0 To ChOutputGrid.Columns.Count - 1
                ' Every column starts at 75 wide, then the wetted perimeter and critical depth
                ' columns are widened to 100.
                .Columns(SharedIndex).Width = New GridLength(75)
                .Columns(SharedIndex).HorizontalAlignment = HorizontalAlignment.Center
            Next
            ChOutputGrid.Columns(6).Width = New GridLength(100)
            ChOutputGrid.Columns(7).Width = New GridLength(100)
        End With
        ' The last column is star-sized so it fills the remaining width, and it never shrinks
        ' below 10.
        ChOutputGrid.Columns(ChOutputGrid.Columns.Count - 1).MinWidth = 10
        ChOutputGrid.Columns(ChOutputGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
    End Sub

#End Region

End Class
