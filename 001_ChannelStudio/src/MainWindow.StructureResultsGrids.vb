' Fills the shared ResultsGrid with per-section results for bridge, weir and culvert structures.
' Each Update method first calls its Setup method to rebuild the grid layout. It then walks
' section indexes from RepFirst to RepLast in steps of RepStep and writes one row for each section
' whose SectionType matches. Values come from section-indexed arrays kept elsewhere in MainWindow.
' The loop also overwrites the shared SecNo field and clears Notes, so code that reads either
' after an update sees the new values.
Imports System.Windows

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Inclusive bounds of the section indexes the Update methods walk. A matching section outside
    ''' this range gets no row.
    ''' </summary>
    Private RepFirst As Integer
    Private RepLast As Integer

#Region "Final Results"

    ''' <summary>
    ''' Setup runs first because it clears all columns and rows, so nothing from an earlier table
    ''' layout or run is left behind. Bridge rows are then written in index order.
    ''' </summary>
    Public Sub UpdateResultsBrGrid()

        SetupResultsBrGrid()

        Notes = ""

        ' count is raised before each write, so the first bridge lands on row 2, just below the
        ' label row 0 and unit row 1 that SetupResultsBrGrid fills and freezes.
        Dim count As Integer = 1

        For X = RepFirst To RepLast Step RepStep

            If SectionType(X) = "Bridge" Then
                ' SecNo is set on every match, so after the loop it holds the last bridge index.
                ' It also makes the selection check below true for every row, so the selection
                ' ends on the last row written.
                SecNo = X
                count += 1
                ResultsGrid.Item(count, 0) = Format(X, "#0")
                ' The station is split into hundreds and remainder for "hundreds+remainder" text.
                ' For example, 1234.7 gives 12 and 34.7, shown as "12+35" because the "00" format
                ' rounds.
                Dim DistDown As Single = RiverSta(X)
                Dim DistDownInt As Integer = CInt(Fix(DistDown / 100))
                Dim DistDownDec As Single = DistDown - (DistDownInt * 100)
                ' A remainder that would round up to 100 carries into the hundreds. For example,
                ' 1299.6 gives 12 and 99.6, which becomes "13+00" rather than "12+100".
                If DistDownDec >= 99.5! Then
                    DistDownInt = DistDownInt + 1
                    DistDownDec = 0!
                End If
                ResultsGrid.Item(count, 1) = Format(DistDownInt, "0") + "+" + Format(DistDownDec, "00")
                ResultsGrid.Item(count, 2) = SecId(X)
                ' Data rows opt out of merging, so equal values in adjacent cells stay in separate
                ' cells.
                ResultsGrid.Rows(count).AllowMerging = False

                ' The column order must match the captions built in SetupResultsBrGrid: 3–6 are
                ' geometry, 7–9 are discharges, 10–14 are downstream values and 15–19 are upstream
                ' values.
                ResultsGrid.Item(count, 3) = Format(RlCh(X), UnitFormat)
                ResultsGrid.Item(count, 4) = Format(BrWid(X), UnitFormat)
                ResultsGrid.Item(count, 5) = Format(HCrdEl(X), UnitFormat)
                ResultsGrid.Item(count, 6) = Format(LCrdEl(X), UnitFormat)
                ResultsGrid.Item(count, 7) = Format(QTot(X), UnitFormat)
                ResultsGrid.Item(count, 8) = Format(QBrCu(X), UnitFormat)
                ResultsGrid.Item(count, 9) = Format(QOT(X), UnitFormat)
                ResultsGrid.Item(count, 10) = Format(HgDn(X), UnitFormat)
                ResultsGrid.Item(count, 11) = Format(EgD(X), UnitFormat)
                ResultsGrid.Item(count, 12) = Format(ArDn(X), UnitFormat)
                ResultsGrid.Item(count, 13) = Format(VDn(X), UnitFormat)
                ResultsGrid.Item(count, 14) = Format(TopWDn(X), UnitFormat)
                ResultsGrid.Item(count, 15) = Format(HgUp(X), UnitFormat)
                ResultsGrid.Item(count, 16) = Format(EgU(X), UnitFormat)
                ResultsGrid.Item(count, 17) = Format(ArUp(X), UnitFormat)
                ResultsGrid.Item(count, 18) = Format(VUp(X), UnitFormat)
                ResultsGrid.Item(count, 19) = Format(TopWUp(X), UnitFormat)
                If X = SecNo Then
                    ResultsGrid.Select(count, 0, False)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds the empty bridge table: 21 columns, a hidden row-header column, merged group
    ''' captions, a label row and a unit row, and enough blank rows for the data.
    ''' </summary>
    Public Sub SetupResultsBrGrid()

        ' Detaching any data source leaves the grid unbound, so the Update methods can write cells
        ' directly through Item.
        ResultsGrid.ItemsSource = Nothing

        '=========================================
        'SET COLUMNS
        '=========================================

        ResultsGrid.ColumnHeaders.Columns.Clear()
        ResultsGrid.Columns.Clear()

        'Add 21 columns to main table (last one is a filler column with asterisk)
        For X = 0 To 20
            ResultsGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next

        For X = 0 To ResultsGrid.Columns.Count - 1
            ResultsGrid.Columns(X).Width = New GridLength(60)
            ResultsGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
        Next

        ' These overrides must come after the loop that gives every column the default width of
        ' 60, or they would be reset.
        ResultsGrid.Columns(0).Width = New GridLength(35)
        ResultsGrid.Columns(2).Width = New GridLength(120)
        ResultsGrid.Columns(2).HorizontalAlignment = HorizontalAlignment.Left

        ResultsGrid.Columns(3).Width = New GridLength(75)
        ResultsGrid.Columns(4).Width = New GridLength(75)
        ResultsGrid.Columns(5).Width = New GridLength(75)
        ResultsGrid.Columns(6).Width = New GridLength(75)

        'Hide the rowheader columns (width and border = 0)
        With ResultsGrid.RowHeaders
            .Columns(0).Width = New GridLength(0)
        End With

        ' Group captions are repeated across adjacent header columns (for example "S E C T I O N"
        ' over columns 0–2) so that merging can show each group as one band. Data rows turn
        ' merging off themselves.
        ResultsGrid.AllowMerging = CType(-1, C1.WPF.FlexGrid.AllowMerging)
        ResultsGrid.Rows.Clear()

        '=========================================
        'ADD ROWS
        '=========================================

        Dim Tot As Integer = TotSec
        ' The row count is at least 9 plus 3. For example, TotSec = 5 gives 12 rows and TotSec =
        ' 20 gives 23 rows, which leaves room for two heading rows and up to TotSec + 1 data rows.
        If Tot < 9 Then Tot = 9
        For X = 1 To Tot + 3
            ResultsGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next

        For X = 0 To ResultsGrid.Rows.Count - 1
            ResultsGrid.Rows(X).Height = 24
        Next

        'Allow merging of columnheader (works only once this step is done!)
        With ResultsGrid.ColumnHeaders
            .Rows(0).AllowMerging = True
        End With

        'Setup columnheaders
        With ResultsGrid
            .ColumnHeaders.Rows(0).Height = "30"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center

            ' Identical text in neighbouring cells is what lets the header row merge them into one
            ' caption.
            .ColumnHeaders(0, 0) = "S E C T I O N"
            .ColumnHeaders(0, 1) = "S E C T I O N"
            .ColumnHeaders(0, 2) = "S E C T I O N"

            .ColumnHeaders(0, 3) = "B R I D G E"
            .ColumnHeaders(0, 4) = "B R I D G E"
            .ColumnHeaders(0, 5) = "B R I D G E"
            .ColumnHeaders(0, 6) = "B R I D G E"

            .ColumnHeaders(0, 7) = "D I S C H A R G E"
            .ColumnHeaders(0, 8) = "D I S C H A R G E"
            .ColumnHeaders(0, 9) = "D I S C H A R G E"

            .ColumnHeaders(0, 10) = "I N S I D E  D O W N S T R E A M"
            .ColumnHeaders(0, 11) = "I N S I D E  D O W N S T R E A M"
            .ColumnHeaders(0, 12) = "I N S I D E  D O W N S T R E A M"
            .ColumnHeaders(0, 13) = "I N S I D E  D O W N S T R E A M"
            .ColumnHeaders(0, 14) = "I N S I D E  D O W N S T R E A M"

            .ColumnHeaders(0, 15) = "I N S I D E  U P S T R E A M"
            .ColumnHeaders(0, 16) = "I N S I D E  U P S T R E A M"
            .ColumnHeaders(0, 17) = "I N S I D E  U P S T R E A M"
            .ColumnHeaders(0, 18) = "I N S I D E  U P S T R E A M"
            .ColumnHeaders(0, 19) = "I N S I D E  U P S T R E A M"

        End With

        ' Row 0 of the body holds the per-column labels and row 1 holds the unit strings. Both are
        ' styled like headers and frozen below, so they stay in view while scrolling.
        ResultsGrid.Item(0, 0) = "No."
        ResultsGrid.Item(0, 1) = "Station"
        ResultsGrid.Item(0, 2) = "Name"
        ResultsGrid.Item(0, 3) = "Dist Down"
        ResultsGrid.Item(0, 4) = "Deck Width"
        ResultsGrid.Item(0, 5) = "High Chord"
        ResultsGrid.Item(0, 6) = "Low Chord"
        ResultsGrid.Item(0, 7) = "Total"
        ResultsGrid.Item(0, 8) = "Bridge"
        ResultsGrid.Item(0, 9) = "Over Top"
        ResultsGrid.Item(0, 10) = "WSE"
        ResultsGrid.Item(0, 11) = "EGL"
        ResultsGrid.Item(0, 12) = "Area"
        ResultsGrid.Item(0, 13) = "Vel"
        ResultsGrid.Item(0, 14) = "Top Wid"
        ResultsGrid.Item(0, 15) = "WSE"
        ResultsGrid.Item(0, 16) = "EGL"
        ResultsGrid.Item(0, 17) = "Area"
        ResultsGrid.Item(0, 18) = "Vel"
        ResultsGrid.Item(0, 19) = "Top Wid"

        ResultsGrid.Item(1, 0) = ""
        ResultsGrid.Item(1, 1) = "(" + UnitFeet + ")"
        ResultsGrid.Item(1, 2) = ""
        ResultsGrid.Item(1, 3) = "(" + UnitFeet + ")"
        ResultsGrid.Item(1, 4) = "(" + UnitFeet + ")"
        ResultsGrid.Item(1, 5) = "(" + UnitFeet + ")"
        ResultsGrid.Item(1, 6) = "(" + UnitFeet + ")"
        ResultsGrid.Item(1, 7) = "(" + UnitQ + ")"
        ResultsGrid.Item(1, 8) = "(" + UnitQ + ")"
        ResultsGrid.Item(1, 9) = "(" + UnitQ + ")"
        ResultsGrid.Item(1, 10) = "(" + UnitFeet + ")"
        ResultsGrid.Item(1, 11) = "(" + UnitFeet + ")"
        ResultsGrid.Item(1, 12) = "(" + UnitArea + ")"
        ResultsGrid.Item(1, 13) = "(" + UnitVel + ")"
        ResultsGrid.Item(1, 14) = "(" + UnitFeet + ")"
        ResultsGrid.Item(1, 15) = "(" + UnitFeet + ")"
        ResultsGrid.Item(1, 16) = "(" + UnitFeet + ")"
        ResultsGrid.Item(1, 17) = "(" + UnitArea + ")"
        ResultsGrid.Item(1, 18) = "(" + UnitVel + ")"
        ResultsGrid.Item(1, 19) = "(" + UnitFeet + ")"

        ResultsGrid.Rows(0).Background = ResultsGrid.ColumnHeaderBackground
        ResultsGrid.Rows(1).Background = ResultsGrid.ColumnHeaderBackground

        ' Freezing two rows keeps the label and unit rows fixed. This is also why the Update
        ' methods start writing data at row 2.
        ResultsGrid.Rows.Frozen = 2

        ' Column 20 receives no data. Giving it a star width lets it take up the leftover space,
        ' and MinWidth keeps it from collapsing entirely.
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).MinWidth = 1
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

    ''' <summary>
    ''' Uses the same loop and station formatting as the bridge table, but only for sections of type
    ''' "Weir", on a layout built by SetupWeirResultsGrid. Columns 0–12 are written.
    ''' </summary>
    Public Sub UpdateWeirResultsGrid()

        SetupWeirResultsGrid()

        Notes = ""

        Dim count As Integer = 1

        For X = RepFirst To RepLast Step RepStep

            If SectionType(X) = "Weir" Then
                SecNo = X
                count += 1
                ResultsGrid.Item(count, 0) = Format(X, "#0")
                ' A is the depth of ChHGL above HCrdEl, clamped at zero. For example, 102.3 −
                ' 101.0 = 1.3, while 100.5 − 101.0 = −0.5 is shown as 0.
                Dim A As Single = ChHGL(X) - HCrdEl(X)
                If A < 0 Then A = 0
                Dim DistDown As Single = RiverSta(X)
                Dim DistDownInt As Integer = CInt(Fix(DistDown / 100))
                Dim DistDownDec As Single = DistDown - (DistDownInt * 100)
                If DistDownDec >= 99.5! Then
                    DistDownInt = DistDownInt + 1
                    DistDownDec = 0!
                End If
                ResultsGrid.Item(count, 1) = Format(DistDownInt, "0") + "+" + Format(DistDownDec, "00")
                ResultsGrid.Item(count, 2) = SecId(X)
                ResultsGrid.Rows(count).AllowMerging = False
                ResultsGrid.Item(count, 3) = Format(RlCh(X), UnitFormat)
                ResultsGrid.Item(count, 4) = Format(BrWid(X), UnitFormat)
                ResultsGrid.Item(count, 5) = Format(HCrdEl(X), UnitFormat)
                ' In the weir layout, column 6 carries CrestLen where the bridge table carries the
                ' low chord, and columns 8–12 hold channel values rather than discharges.
                ResultsGrid.Item(count, 6) = Format(CrestLen(X), UnitFormat)

                ResultsGrid.Item(count, 7) = Format(QTot(X), UnitFormat)
                ResultsGrid.Item(count, 8) = Format(ChHGL(X), UnitFormat)
                ResultsGrid.Item(count, 9) = Format(VelCh(X), UnitFormat)
                ResultsGrid.Item(count, 10) = Format(ChEGL(X), UnitFormat)
                ResultsGrid.Item(count, 11) = Format(A, UnitFormat)
                ResultsGrid.Item(count, 12) = Format(TopWid(X), UnitFormat)
                If X = SecNo Then
                    ResultsGrid.Select(count, 0, False)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Writes one row per "Culvert" section on the layout from SetupResultsCulvGrid. This table
    ''' fills columns 0–21, more than the bridge and weir tables.
    ''' </summary>
    Public Sub UpdateResultsCulvGrid()

        SetupResultsCulvGrid()

        Notes = ""

        Dim count As Integer = 1

        For X = RepFirst To RepLast Step RepStep

            If SectionType(X) = "Culvert" Then
                SecNo = X
                count += 1
                ResultsGrid.Item(count, 0) = Format(X, "#0")
                Dim DistDown As Single = RiverSta(X)
                Dim DistDownInt As Integer = CInt(Fix(DistDown / 100))
                Dim DistDownDec As Single = DistDown - (DistDownInt * 100)
                If DistDownDec >= 99.5! Then
                    DistDownInt = DistDownInt + 1
                    DistDownDec = 0!
                End If
                ResultsGrid.Item(count, 1) = Format(DistDownInt, "0") + "+" + Format(DistDownDec, "00")
                ResultsGrid.Item(count, 2) = SecId(X)
                ResultsGrid.Rows(count).AllowMerging = False
                ResultsGrid.Item(count, 3) = Format(RlCh(X), UnitFormat)
                ResultsGrid.Item(count, 4) = Format(BrWid(X), UnitFormat)
                ' Column 5 shows the shape as text from the CuShape code. Column 6 then shows the
                ' size in a form that depends on that same code.
                ResultsGrid.Item(count, 5) = CulvertMod.GetCulvShape(CuShape(X))
                Dim C5 As String

                ' Shape code 0 shows only PRise. Any other code shows rise x span, and a barrel
                ' count above 1 is appended. For example, with a two-decimal UnitFormat, rise 4,
                ' span 6 and Nb 2 give "4.00 x 6.00 (2b)".
                If CuShape(X) = 0 Then
                    C5 = Format(PRise(X), UnitFormat)
                Else
                    C5 = Format(PRise(X), UnitFormat) + " x " + Format(PSpan(X), UnitFormat)
                End If

                If Nb(X) > 1 Then
                    C5 = C5 + " (" + Format(Nb(X), "0") + "b)"
                End If

                ResultsGrid.Item(count, 6) = C5
                ' NvCh always uses three decimals, whatever UnitFormat is.
                ResultsGrid.Item(count, 7) = Format(NvCh(X), "0.000")
                ResultsGrid.Item(count, 8) = Format(HCrdEl(X), UnitFormat)
                ResultsGrid.Item(count, 9) = Format(QTot(X), UnitFormat)
                ResultsGrid.Item(count, 10) = Format(QBrCu(X), UnitFormat)
                ResultsGrid.Item(count, 11) = Format(QOT(X), UnitFormat)
                ResultsGrid.Item(count, 12) = Format(InvD(X), UnitFormat)
                ResultsGrid.Item(count, 13) = Format(DepD(X), UnitFormat)
                ResultsGrid.Item(count, 14) = Format(VDn(X), UnitFormat)
                ResultsGrid.Item(count, 15) = Format(HgDn(X), UnitFormat)
                ResultsGrid.Item(count, 16) = Format(InvU(X), UnitFormat)
                ResultsGrid.Item(count, 17) = Format(DepU(X), UnitFormat)
                ResultsGrid.Item(count, 18) = Format(VUp(X), UnitFormat)
                ResultsGrid.Item(count, 19) = Format(HgUp(X), UnitFormat)
                ResultsGrid.Item(count, 20) = Format(HgJ(X), UnitFormat)
                ' SecNo equals X at this point. A zero barrel count, span or rise shows "n/a",
                ' which also keeps PRise = 0 out of the division below.
                If Nb(SecNo) = 0 Or PSpan(SecNo) = 0 Or PRise(SecNo) = 0 Then
                    ResultsGrid.Item(count, 21) = "n/a"
                Else
                    ' This is the height of HgJ above the upstream invert, divided by the rise.
                    ' For example, HgJ 105, InvU 100 and PRise 4 give 1.25.
                    ResultsGrid.Item(count, 21) = Format((HgJ(X) - InvU(X)) / PRise(X), UnitFormat)
                End If

                If X = SecNo Then
                    ResultsGrid.Select(count, 0, False)
                End If
            End If
        Next

    End Sub


#End Region

End Class
