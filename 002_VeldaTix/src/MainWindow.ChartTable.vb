' Builds a FlexGrid table of hydrograph ordinates that follows the current chart choices. It first
' gathers the hydrographs to show into a local list: the picked ones and, for a single pick, the
' related junction, reach or pond hydrographs. For each list entry it then adds a block of
' columns, fills three header rows and one data row per time step, and marks peak rows with bold
' labels. All inputs come from shared form state, such as HydSelections, HydType, Hyd, Qpk,
' IdfIndex, Dur and the chart toggle buttons, so these must be filled before the call. Each
' block's column count is decided once, and the header, width and data steps must write to the
' same offsets.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Rows is the last time-step index, so the grid gets rows + 1 data rows, numbered 0 to rows. A
    ''' tunits of 1 shows time in minutes and 60 shows hours; any other value leaves the time cells
    ''' and their unit header empty.
    ''' </summary>
    Public Sub SetupChartTable(rows As Integer, tunits As Integer)
        ' Rebuilds the three header rows from scratch: row 0 holds the legend name, row 1 the
        ' quantity name and row 2 the unit.
        ChartGrid.ColumnHeaders.Rows.Clear()
        ChartGrid.ColumnHeaders.Rows.Add(New Row())
        ChartGrid.ColumnHeaders.Rows.Add(New Row())
        ChartGrid.ColumnHeaders.Rows.Add(New Row())
        ChartGrid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
        ChartGrid.ColumnHeaders.Rows(0).FontFamily = New FontFamily("Arial Bold")
        ChartGrid.ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
        ChartGrid.ColumnHeaders.Rows(1).FontFamily = New FontFamily("Arial Bold")
        ChartGrid.Marquee.StrokeThickness = 1
        ChartGrid.RowHeaders.Rows.Clear()
        ChartGrid.ColumnHeaders.Columns.Clear()


        Dim iCol As Integer = 0
        ' TotCol holds the index of the last column added so far; starting it at -1 makes the
        ' first block begin at column 0.
        Dim TotCol As Integer = -1
        Dim i, Selection As Integer
        ' Entries start at index 1, and SelectionCount holds the last filled index.
        Dim SelectionArray(MaxSelections * (MaxSelections + 1)) As Integer
        Dim SelectionCount As Integer = 0

        'Set all data grid columns and rows
        ChartGrid.Rows.Clear()


        For X = 1 To rows + 1
            ChartGrid.Rows.Add(New Row())
        Next

        For j = 1 To MaxSelections
            Dim Y As Integer = HydSelections(j)
            ' A slot counts only when it holds a hydrograph number and that hydrograph has a
            ' positive peak for the current IdfIndex, so empty or zero-flow picks add no columns.
            If Y > 0 And Qpk(Y, IdfIndex) > 0 Then
                SelectionCount += 1
                SelectionArray(SelectionCount) = HydSelections(j)

                ' Related hydrographs are added only when the second pick slot is empty, that is,
                ' when a single hydrograph is charted.
                If HydSelections(2) = 0 Then
                    Select Case HydType(Y)
                        Case "Junction"
                            ' Each lower-numbered hydrograph that ComboSel marks for this junction
                            ' and that has a positive peak follows the junction in the list.
                            For i = 1 To Y - 1
                                If ComboSel(Y, i) And Qpk(i, IdfIndex) > 0 Then
                                    SelectionCount += 1
                                    SelectionArray(SelectionCount) = i
                                End If
                            Next
                        Case "Reach"
                            SelectionCount += 1
                            SelectionArray(SelectionCount) = InflowA(Y)
                        ' The inflow, and for a connected pond the pond itself a second time, are
                        ' added only when the pond, volume and elevation views are all off. A
                        ' connected pond then gives the list pond, inflow, pond, and the later
                        ' test j > 1 And Y = SelectionArray(1) picks out that repeat.
                        Case "Pond Route"
                            If Not ChartButPond.IsChecked And Not ChartVolOn And Not ElvTOn Then
                                SelectionCount += 1
                                SelectionArray(SelectionCount) = InflowA(Y)
                                If PondConnect(Y) Then
                                    SelectionCount += 1
                                    SelectionArray(SelectionCount) = Y
                                End If
                            End If
                        ' Diversions add no companion hydrograph.
                        Case "Diversion1", "Diversion2"

                    End Select

                End If

            End If

        Next j

        Selection = 0
        'Set Column and Rows for Table based on chart choices
        For j = 1 To SelectionCount
            Dim Y As Integer = SelectionArray(j)

            ' Each block starts right after the previous one. With two-column blocks, for example,
            ' the first block spans columns 0 to 1 and the second starts at column 2.
            iCol = TotCol + 1

            ' VB And binds tighter than Or. For a single pick, a third column is added when the
            ' pond view is on for a pond, volume is on, or elevation is on for a pond; with
            ' several picks only volume adds it, through the ElseIf. The same test recurs for
            ' headers and widths and must stay in step with this one.
            If (ChartButPond.IsChecked And HydType(Y) = "Pond Route" Or ChartVolOn Or ElvTOn And HydType(Y) = "Pond Route") And HydSelections(2) = 0 Then
                TotCol = TotCol + 3
            ElseIf ChartVolOn Then
                TotCol = TotCol + 3
            Else
                TotCol = TotCol + 2
            End If
            ' For NRCS Runoff in single-pick mode, with the rain button checked and visible,
            ' precipitation adds a column after volume or after flow. For example, rain plus
            ' volume makes TotCol grow by 4.
            If C1ChartButRain.IsChecked And HydType(Y) = "NRCS Runoff" And C1ChartButRain.IsVisible And HydSelections(2) = 0 Then
                TotCol = TotCol + 1
            End If


            For X = iCol To TotCol
                ChartGrid.Columns.Add(New Column())
            Next X

            Dim LegName As String

            ' With legends on, the header uses the hydrograph name with its optional prefix.
            ' Otherwise it uses the two-digit number and type, so hydrograph 7 of type Reach gives
            ' "07 - Reach".
            If ChartLegendOn Then
                Dim hname As String = HydName(Y)
                If HydNamePrefix(Y) > 0 Then hname = GetHydNamePrefix(HydNamePrefix(Y)) & " " & hname
                LegName = hname

                ' The last entry of a connected-pond list is the repeated pond, so it is
                ' relabelled; the pond view toggle then overrides the name with upper or lower
                ' outflow, chosen by UpperPondView.
                If HydType(Y) = "Pond Route" And PondConnect(Y) And j = SelectionCount Then
                    If HydSelections(2) = 0 Then
                        LegName = "Upper Pond Out"
                    Else
                        LegName = hname
                    End If
                    If ChartButPond.IsChecked And UpperPondView Then
                        LegName = "Upper Pond Out"
                    ElseIf ChartButPond.IsChecked Then
                        LegName = "Lower Pond Out"
                    End If
                End If
            Else
                ' Without legends, a connected pond gets an "(i)" suffix on its first entry or in
                ' multi-pick mode, and its repeated entry is labelled as the upper pond outflow.
                If PondConnect(Y) Then
                    If HydSelections(2) = 0 Then
                        If j = 1 Then
                            LegName = Format(Y, "00") & " - " & HydType(Y) & "(i)"
                        Else
                            LegName = "Upper Pond Out"
                        End If
                    Else
                        LegName = Format(Y, "00") & " - " & HydType(Y) & "(i)"
                    End If
                    If ChartButPond.IsChecked And UpperPondView Then
                        LegName = "Upper Pond Out"
                    ElseIf ChartButPond.IsChecked Then
                        LegName = "Lower Pond Out"
                    End If
                Else
                    LegName = Format(Y, "00") & " - " & HydType(Y)
                End If
            End If

            With ChartGrid
                .ColumnHeaders.Rows(0).Height = "22"
                ' The same legend text goes into each row-0 cell of the block, so merging can join
                ' them into one heading across the block.
                .ColumnHeaders.Rows(0).AllowMerging = True
                .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
                .ColumnHeaders(0, iCol) = LegName
                .ColumnHeaders(0, iCol + 1) = LegName
                If (ChartButPond.IsChecked And HydType(Y) = "Pond Route" Or ChartVolOn Or ElvTOn And HydType(Y) = "Pond Route") And HydSelections(2) = 0 Then
                    .ColumnHeaders(0, iCol + 2) = LegName
                End If
                If C1ChartButRain.IsChecked And HydType(Y) = "NRCS Runoff" And HydSelections(2) = 0 And C1ChartButRain.IsVisible Then
                    If ChartVolOn Then
                        .ColumnHeaders(0, iCol + 3) = LegName
                    Else
                        .ColumnHeaders(0, iCol + 2) = LegName
                    End If
                End If
                ' Volume always sits in a block's third column, and this write applies in both
                ' single and multi-pick modes, matching the ElseIf that widened the block.
                If ChartVolOn Then
                    .ColumnHeaders(0, iCol + 2) = LegName
                End If
                .ColumnHeaders.Rows(1).Height = "22"
                .ColumnHeaders.Rows(1).HorizontalAlignment = HorizontalAlignment.Center
                .ColumnHeaders(1, iCol) = "Time"
                If HydType(Y) = "Pond Route" Then
                    .ColumnHeaders(1, iCol + 1) = "Outflow"
                Else
                    .ColumnHeaders(1, iCol + 1) = "Flow"
                End If
                If HydSelections(2) = 0 Then
                    If ChartVolOn Then
                        .ColumnHeaders(1, iCol + 2) = "Volume"
                    Else
                        If (ElvTOn Or ChartButPond.IsChecked) And HydType(Y) = "Pond Route" Then
                            .ColumnHeaders(1, iCol + 2) = "Elevation"
                        End If
                    End If
                End If
                If C1ChartButRain.IsChecked And HydType(Y) = "NRCS Runoff" And HydSelections(2) = 0 And C1ChartButRain.IsVisible Then
                    If ChartVolOn Then
                        .ColumnHeaders(1, iCol + 3) = "Precip"
                    Else
                        .ColumnHeaders(1, iCol + 2) = "Precip"
                    End If
                End If
                If ChartVolOn Then
                    .ColumnHeaders(1, iCol + 2) = "Volume"
                End If
                .ColumnHeaders.Rows(2).Height = "22"
                .ColumnHeaders.Rows(2).HorizontalAlignment = HorizontalAlignment.Center
                Select Case tunits
                    Case 1
                        .ColumnHeaders(2, iCol) = "(min)"
                    Case 60
                        .ColumnHeaders(2, iCol) = "(hrs)"
                End Select
                ' UnitQ, UnitVol, UnitFeet and UnitIn supply the unit labels, so the headers
                ' follow whatever units those fields hold.
                .ColumnHeaders(2, iCol + 1) = "(" & UnitQ & ")"
                If HydSelections(2) = 0 Then
                    If ChartVolOn Then
                        .ColumnHeaders(2, iCol + 2) = "(" & UnitVol & ")"
                    Else
                        If (ElvTOn Or ChartButPond.IsChecked) And HydType(Y) = "Pond Route" Then
                            .ColumnHeaders(2, iCol + 2) = "(" & UnitFeet & ")"
                        End If
                    End If
                End If
                If C1ChartButRain.IsChecked And HydType(Y) = "NRCS Runoff" And HydSelections(2) = 0 And C1ChartButRain.IsVisible Then
                    If ChartVolOn Then
                        .ColumnHeaders(2, iCol + 3) = "(" & UnitIn & ")"
                    Else
                        .ColumnHeaders(2, iCol + 2) = "(" & UnitIn & ")"
                    End If
                End If
                If ChartVolOn Then
                    .ColumnHeaders(2, iCol + 2) = "(" & UnitVol & ")"
                End If
                ' Each data column is fixed at 75 wide and centred. Only columns the block owns
                ' are touched, using the same conditions as the width calculation above.
                .Columns(iCol).Width = New GridLength(75)
                .Columns(iCol).HorizontalAlignment = HorizontalAlignment.Center
                .Columns(iCol + 1).Width = New GridLength(75)
                .Columns(iCol + 1).HorizontalAlignment = HorizontalAlignment.Center
                If (ChartButPond.IsChecked And HydType(Y) = "Pond Route" Or ChartVolOn Or ElvTOn And HydType(Y) = "Pond Route") And HydSelections(2) = 0 Then
                    .Columns(iCol + 2).Width = New GridLength(75)
                    .Columns(iCol + 2).HorizontalAlignment = HorizontalAlignment.Center
                End If
                If C1ChartButRain.IsChecked And HydType(Y) = "NRCS Runoff" And HydSelections(2) = 0 And C1ChartButRain.IsVisible Then
                    If ChartVolOn Then
                        .Columns(iCol + 3).Width = New GridLength(75)
                        .Columns(iCol + 3).HorizontalAlignment = HorizontalAlignment.Center
                    Else
                        .Columns(iCol + 2).Width = New GridLength(75)
                        .Columns(iCol + 2).HorizontalAlignment = HorizontalAlignment.Center
                    End If
                End If
                If ChartVolOn Then
                    .Columns(iCol + 2).Width = New GridLength(75)
                    .Columns(iCol + 2).HorizontalAlignment = HorizontalAlignment.Center
                End If

            End With

            ' The grid is drawn through MyCellFactory, which is reassigned on every pass of the
            ' loop.
            ChartGrid.CellFactory = New MyCellFactory
            ' JHyd is this block's running volume and restarts at zero for each hydrograph.
            Dim JHyd As Single = 0

            For i = 0 To rows
                ' Time is the step index times Dur. With Dur 5, row 12 shows "60" in minutes or
                ' "1.00" in hours.
                Select Case tunits
                    Case 1
                        ChartGrid(i, iCol) = Format(i * Dur, "0")
                    Case 60
                        ChartGrid(i, iCol) = Format(i * Dur / tunits, "0.00")
                End Select

                ' In pond view on a connected pond, the flow column shows InH for the upper pond
                ' and Hyd for the lower one.
                If ChartButPond.IsChecked And HydType(Y) = "Pond Route" And PondConnect(Y) Then
                    If UpperPondView Then
                        ChartGrid(i, iCol + 1) = Format(InH(i, Y, IdfIndex), FormatQ(InH(i, Y, IdfIndex)))
                    Else
                        ChartGrid(i, iCol + 1) = Format(Hyd(i, Y, IdfIndex), FormatQ(Hyd(i, Y, IdfIndex)))
                    End If
                Else
                    ' The repeated pond entry of a connected-pond list shows InH rather than Hyd,
                    ' so its values differ from the first pond entry.
                    If HydType(Y) = "Pond Route" And PondConnect(Y) And j > 1 And Y = SelectionArray(1) Then
                        ChartGrid(i, iCol + 1) = Format(InH(i, Y, IdfIndex), FormatQ(InH(i, Y, IdfIndex)))
                    Else
                        ChartGrid(i, iCol + 1) = Format(Hyd(i, Y, IdfIndex), FormatQ(Hyd(i, Y, IdfIndex)))
                    End If
                End If

                If HydSelections(2) = 0 Then
                    If ChartVolOn Then
                        If i > 0 Then
                            ' Volume is a running sum of flow times Dur * 60 from row 1 on, so row
                            ' 0 shows zero. With Dur 5 and flows 2 and 4 in rows 1 and 2, the sums
                            ' are 600 and 1800, formatted with AcreFormat.
                            JHyd += Hyd(i, Y, IdfIndex) * Dur * 60
                        End If
                        ChartGrid(i, iCol + 2) = Format(JHyd, AcreFormat)
                    Else
                        ' Elevation comes from IEvT for the upper pond in pond view and from EvT
                        ' in every other pond case.
                        If (ElvTOn Or ChartButPond.IsChecked) And HydType(Y) = "Pond Route" And PondConnect(Y) Then
                            If ChartButPond.IsChecked And UpperPondView Then
                                ChartGrid(i, iCol + 2) = Format(IEvT(i, Y, IdfIndex), UnitFormat)
                            Else
                                ChartGrid(i, iCol + 2) = Format(EvT(i, Y, IdfIndex), UnitFormat)
                            End If
                        ElseIf (ElvTOn Or ChartButPond.IsChecked) And HydType(Y) = "Pond Route" And Not PondConnect(Y) Then
                            ChartGrid(i, iCol + 2) = Format(EvT(i, Y, IdfIndex), UnitFormat)
                        End If
                    End If
                    ' Precipitation reads Pt for the current StormIndex and IdfIndex, and goes
                    ' after the volume column when volume is on.
                    If C1ChartButRain.IsChecked And HydType(Y) = "NRCS Runoff" And C1ChartButRain.IsVisible Then
                        If ChartVolOn Then
                            ChartGrid(i, iCol + 3) = Format(Pt(StormIndex, i, IdfIndex), PrecipFormat)
                        Else
                            ChartGrid(i, iCol + 2) = Format(Pt(StormIndex, i, IdfIndex), PrecipFormat)
                        End If
                    End If
                Else
                    ' In multi-pick mode only the volume column can exist, so elevation and
                    ' precipitation are never filled here.
                    If ChartVolOn Then
                        If i > 0 Then
                            JHyd += Hyd(i, Y, IdfIndex) * Dur * 60
                        End If
                        ChartGrid(i, iCol + 2) = Format(JHyd, AcreFormat)
                    End If
                End If
            Next i


            'Show the peak rows in bold
            For X = 1 To rows
                ' The repeated pond entry gets no bold rows, so the pond's peak is marked only
                ' once.
                If HydType(Y) = "Pond Route" And PondConnect(Y) And j > 1 And Y = SelectionArray(1) Then Exit For
                ' X runs from 1 to rows, so only rows 0 to rows - 1 are checked and the last data
                ' row is never bolded.
                i = X - 1

                'Change values for Pond upper outflow selecton
                If ChartButPond.IsChecked And PondConnect(Y) And HydType(Y) = "Pond Route" And UpperPondView Then
                    ' In upper pond view, each row whose IEvT equals InMEL is bolded. There is no
                    ' early exit, so Selection ends on the last matching row for HNo.
                    If IEvT(i, Y, IdfIndex) = InMEL(Y, IdfIndex) Then
                        ' Selection keeps the row to select at the end, and only for hydrograph
                        ' HNo; it stays 0 when no row matches.
                        If Y = HNo Then Selection = i
                        ' The time and flow cells get bold Label controls in place of text; both
                        ' labels are created anew for each marked row, so each cell holds its own
                        ' control.
                        GridLableTime = New Label()
                        GridLableFlow = New Label()
                        GridLableTime.FontWeight = FontWeights.Bold
                        GridLableTime.HorizontalAlignment = HorizontalAlignment.Center
                        GridLableFlow.FontWeight = FontWeights.Bold
                        GridLableFlow.HorizontalAlignment = HorizontalAlignment.Center
                        Select Case tunits
                            Case 1
                                GridLableTime.Content = Format(i * Dur, "0")
                            Case 60
                                GridLableTime.Content = Format(i * Dur / tunits, "0.00")
                        End Select
                        ChartGrid(i, iCol) = GridLableTime 'Add label to table
                        GridLableFlow.Content = Format(InH(i, Y, IdfIndex), FormatQ(InH(i, Y, IdfIndex)))
                        ChartGrid(i, iCol + 1) = GridLableFlow

                    End If
                Else
                    ' A row is marked only when its flow equals the stored peak exactly.
                    If Hyd(i, Y, IdfIndex) = Qpk(Y, IdfIndex) Then
                        If Y = HNo Then Selection = i
                        GridLableTime = New Label()
                        GridLableFlow = New Label()
                        GridLableTime.FontWeight = FontWeights.Bold
                        GridLableTime.HorizontalAlignment = HorizontalAlignment.Center
                        GridLableFlow.FontWeight = FontWeights.Bold
                        GridLableFlow.HorizontalAlignment = HorizontalAlignment.Center
                        Select Case tunits
                            Case 1
                                GridLableTime.Content = Format(i * Dur, "0")
                            Case 60
                                GridLableTime.Content = Format(i * Dur / tunits, "0.00")
                        End Select
                        ChartGrid(i, iCol) = GridLableTime 'Add label to table
                        GridLableFlow.Content = Format(Hyd(i, Y, IdfIndex), FormatQ(Hyd(i, Y, IdfIndex)))
                        ChartGrid(i, iCol + 1) = GridLableFlow
                        ' The scan stops at the first peak row unless this hydrograph is Mod
                        ' Rational. In that case every row equal to the peak is bolded.
                        If HydType(Y) <> "Mod Rational" Then Exit For

                    End If
                End If

            Next
        Next

        ' A trailing star-width column with a 50 minimum fills the width left after the data
        ' blocks.
        ChartGrid.Columns.Add(New Column())

        ' TotCol is the last data column index, so the scroll bar appears once there are more than
        ' seven data columns. Three two-column blocks give TotCol 5 and keep it hidden; a fourth
        ' block gives 7 and shows it.
        If TotCol > 6 Then
            ChartGrid.HorizontalScrollBarVisibility = ScrollBarVisibility.Visible
        Else
            ChartGrid.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden
        End If
        ChartGrid.Columns(ChartGrid.Columns.Count - 1).MinWidth = 50
        ChartGrid.Columns(ChartGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

        ' In pond view on a pond hydrograph, the row recorded for HNo's peak is selected, with -1
        ' passed as the column.
        If ChartButPond.IsChecked And HydType(HNo) = "Pond Route" Then
            ChartGrid.Select(Selection, -1)
        End If

    End Sub
End Class
