' Builds the results grid layouts for the inline weir and culvert reports, and handles the buttons
' and grid clicks that choose which report is shown. Each setup routine detaches any data source
' and rebuilds columns and rows from scratch. It writes merged group banners into the column
' header, puts labels and unit labels into the first two body rows and freezes them. The report
' buttons and the double-click set the shared ReportNumber to a value from 0 to 3 and then call
' UpdateResultsGrids. A single click turns the selected row's number into SecNo and refreshes the
' section input grid.
Imports System.Windows
Imports System.Windows.Ink
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports C1.WPF
Imports C1.WPF.FlexGrid
Partial Public Class MainWindow
    Inherits System.Windows.Window

    'Results-----------------------------------------------------------------

    Public Sub SetupWeirResultsGrid()

        ' Clearing ItemsSource first lets the grid take columns and rows added by hand. Clearing
        ' both header and body columns means each call starts from an empty layout instead of
        ' appending to the last one.
        ResultsGrid.ItemsSource = Nothing
        ResultsGrid.ColumnHeaders.Columns.Clear()
        ResultsGrid.Columns.Clear()
        ' Fourteen columns (0 to 13) are made, although labels go only into 0 to 12; the extra
        ' last column is later set to star width so it takes up leftover space.
        For X = 0 To 13
            ResultsGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next
        For X = 0 To ResultsGrid.Columns.Count - 1
            ResultsGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
            ResultsGrid.Columns(X).Width = New GridLength(60)
        Next
        ' These override the 60-unit default: the index column is narrow, the name column is wide
        ' and left-aligned, and the four summary columns get 80.
        ResultsGrid.Columns(0).Width = New GridLength(35)
        ResultsGrid.Columns(2).Width = New GridLength(120)
        ResultsGrid.Columns(2).HorizontalAlignment = HorizontalAlignment.Left
        ResultsGrid.Columns(3).Width = New GridLength(80)
        ResultsGrid.Columns(4).Width = New GridLength(80)
        ResultsGrid.Columns(5).Width = New GridLength(80)
        ResultsGrid.Columns(6).Width = New GridLength(80)
        Dim R As GridPanel : R = ResultsGrid.RowHeaders
        ' Zero width hides the row header column, so column 0, holding the section number, serves
        ' as the visible index.
        R.Columns(0).Width = New GridLength(0)

        ResultsGrid.AllowMerging = AllowMerging.All
        ResultsGrid.Rows.Clear()
        Dim Kount As Integer
        ' Kount is TotSec but never below 9, and Kount + 3 rows are added. For TotSec = 4 that
        ' gives 12 rows; for TotSec = 20 it gives 23. Rows 0 and 1 hold labels, leaving Kount + 1
        ' rows for data.
        Kount = TotSec
        If Kount < 9 Then Kount = 9
        For X = 1 To Kount + 3
            Me.ResultsGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next
        For X = 0 To ResultsGrid.Rows.Count - 1
            ResultsGrid.Rows(X).Height = 24
        Next
        With ResultsGrid.ColumnHeaders
            ' Adjacent cells in header row 0 carry identical text on purpose. With merging allowed
            ' on the grid and on this row, each run of equal text shows as one banner across its
            ' group.
            .Rows(0).AllowMerging = True
            With ResultsGrid
                ' The height is given as a string and converted to a number on assignment.
                .ColumnHeaders.Rows(0).Height = "30"
                .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
                .ColumnHeaders(0, 0) = "S E C T I O N"
                .ColumnHeaders(0, 1) = "S E C T I O N"
                .ColumnHeaders(0, 2) = "S E C T I O N"
                .ColumnHeaders(0, 3) = "S U M M A R Y"
                .ColumnHeaders(0, 4) = "S U M M A R Y"
                .ColumnHeaders(0, 5) = "S U M M A R Y"
                .ColumnHeaders(0, 6) = "S U M M A R Y"
                .ColumnHeaders(0, 7) = "I N L I N E  W E I R"
                .ColumnHeaders(0, 8) = "I N L I N E  W E I R"
                .ColumnHeaders(0, 9) = "I N L I N E  W E I R"
                .ColumnHeaders(0, 10) = "I N L I N E  W E I R"
                .ColumnHeaders(0, 11) = "I N L I N E  W E I R"
                .ColumnHeaders(0, 12) = "I N L I N E  W E I R"
            End With
        End With

        ' Rows 0 and 1 are ordinary body rows used as a second header level, with names here and
        ' unit labels in the row below.
        ResultsGrid(0, 0) = "No."
        ResultsGrid(0, 1) = "Station"
        ResultsGrid(0, 2) = "Name"
        ResultsGrid(0, 3) = "Dist Down"
        ResultsGrid(0, 4) = "Weir Width"
        ResultsGrid(0, 5) = "Crest Elev"
        ResultsGrid(0, 6) = "Crest Width"

        ResultsGrid(0, 7) = "Q"
        ResultsGrid(0, 8) = "WSE"
        ResultsGrid(0, 9) = "Vel"
        ResultsGrid(0, 10) = "EGL"
        ResultsGrid(0, 11) = "Depth"
        ResultsGrid(0, 12) = "Top Wid"

        ResultsGrid(1, 0) = ""
        ' Unit labels are copied from UnitFeet, UnitQ and UnitVel when the grid is built, so a
        ' change of units shows only after this setup runs again.
        ResultsGrid(1, 1) = "(" & UnitFeet & ")"
        ResultsGrid(1, 2) = ""
        ResultsGrid(1, 3) = "(" & UnitFeet & ")"
        ResultsGrid(1, 4) = "(" & UnitFeet & ")"
        ResultsGrid(1, 5) = "(" & UnitFeet & ")"
        ResultsGrid(1, 6) = "(" & UnitFeet & ")"

        ResultsGrid(1, 7) = "(" & UnitQ & ")"
        ResultsGrid(1, 8) = "(" & UnitFeet & ")"
        ResultsGrid(1, 9) = "(" & UnitVel & ")"
        ResultsGrid(1, 10) = "(" & UnitFeet & ")"
        ResultsGrid(1, 11) = "(" & UnitFeet & ")"
        ResultsGrid(1, 12) = "(" & UnitFeet & ")"

        ' Painting the two label rows with the header background and freezing them keeps them
        ' visible and looking like headers while the data rows scroll.
        ResultsGrid.Rows(0).Background = ResultsGrid.ColumnHeaderBackground
        ResultsGrid.Rows(1).Background = ResultsGrid.ColumnHeaderBackground
        ResultsGrid.Rows.Frozen = 2

        ' Star width makes the last, unlabelled column take whatever width is left; MinWidth 1
        ' keeps it from collapsing entirely.
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).MinWidth = 1
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub

    ''' <summary>
    ''' Builds the culvert layout the same way as the weir layout, but with 23 columns (0 to 22),
    ''' labels on 0 to 21 and five banner groups. The row count rule and frozen label rows are
    ''' identical, so a change to one layout usually belongs in both.
    ''' </summary>
    Public Sub SetupResultsCulvGrid()

        ResultsGrid.ItemsSource = Nothing
        ResultsGrid.ColumnHeaders.Columns.Clear()
        ResultsGrid.Columns.Clear()
        For X = 0 To 22
            ResultsGrid.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next
        For X = 0 To ResultsGrid.Columns.Count - 1
            ResultsGrid.Columns(X).HorizontalAlignment = HorizontalAlignment.Center
            ResultsGrid.Columns(X).Width = New GridLength(60)
        Next
        ResultsGrid.Columns(0).Width = New GridLength(35)
        ResultsGrid.Columns(2).Width = New GridLength(120)
        ResultsGrid.Columns(2).HorizontalAlignment = HorizontalAlignment.Left
        ' Culvert description columns are 75 wide, with 90 for the size column.
        ResultsGrid.Columns(3).Width = New GridLength(75)
        ResultsGrid.Columns(4).Width = New GridLength(75)
        ResultsGrid.Columns(5).Width = New GridLength(75)
        ResultsGrid.Columns(6).Width = New GridLength(90)
        Dim R As GridPanel : R = ResultsGrid.RowHeaders
        R.Columns(0).Width = New GridLength(0)

        ResultsGrid.AllowMerging = AllowMerging.All
        ResultsGrid.Rows.Clear()
        Dim Kount As Integer
        Kount = TotSec
        If Kount < 9 Then Kount = 9
        For X = 1 To Kount + 3
            Me.ResultsGrid.Rows.Add(New C1.WPF.FlexGrid.Row)
        Next
        For X = 0 To ResultsGrid.Rows.Count - 1
            ResultsGrid.Rows(X).Height = 24
        Next
        With ResultsGrid.ColumnHeaders
            .Rows(0).AllowMerging = True
            With ResultsGrid
                .ColumnHeaders.Rows(0).Height = "30"
                .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
                .ColumnHeaders(0, 0) = "S E C T I O N"
                .ColumnHeaders(0, 1) = "S E C T I O N"
                .ColumnHeaders(0, 2) = "S E C T I O N"
                .ColumnHeaders(0, 3) = "C U L V E R T"
                .ColumnHeaders(0, 4) = "C U L V E R T"
                .ColumnHeaders(0, 5) = "C U L V E R T"
                .ColumnHeaders(0, 6) = "C U L V E R T"
                .ColumnHeaders(0, 7) = "C U L V E R T"
                .ColumnHeaders(0, 8) = "C U L V E R T"
                .ColumnHeaders(0, 9) = "D I S C H A R G E"
                .ColumnHeaders(0, 10) = "D I S C H A R G E"
                .ColumnHeaders(0, 11) = "D I S C H A R G E"
                .ColumnHeaders(0, 12) = "D O W N S T R E A M"
                .ColumnHeaders(0, 13) = "D O W N S T R E A M"
                .ColumnHeaders(0, 14) = "D O W N S T R E A M"
                .ColumnHeaders(0, 15) = "D O W N S T R E A M"
                .ColumnHeaders(0, 16) = "U P S T R E A M"
                .ColumnHeaders(0, 17) = "U P S T R E A M"
                .ColumnHeaders(0, 18) = "U P S T R E A M"
                .ColumnHeaders(0, 19) = "U P S T R E A M"
                .ColumnHeaders(0, 20) = "U P S T R E A M"
                .ColumnHeaders(0, 21) = "U P S T R E A M"

            End With
        End With

        ResultsGrid(0, 0) = "No."
        ResultsGrid(0, 1) = "Station"
        ResultsGrid(0, 2) = "Name"
        ResultsGrid(0, 3) = "Dist Down"
        ResultsGrid(0, 4) = "Length"
        ResultsGrid(0, 5) = "Shape"
        ResultsGrid(0, 6) = "Size"
        ResultsGrid(0, 7) = "n-value"
        ResultsGrid(0, 8) = "Top Elev"

        ResultsGrid(0, 9) = "Total"
        ResultsGrid(0, 10) = "Culvert"
        ResultsGrid(0, 11) = "Over Top"

        ResultsGrid(0, 12) = "Invert"
        ResultsGrid(0, 13) = "Depth"
        ResultsGrid(0, 14) = "Vel"
        ResultsGrid(0, 15) = "HGL"

        ResultsGrid(0, 16) = "Invert"
        ResultsGrid(0, 17) = "Depth"
        ResultsGrid(0, 18) = "Vel"
        ResultsGrid(0, 19) = "HGL"
        ResultsGrid(0, 20) = "Hw"
        ResultsGrid(0, 21) = "Hw/D"

        ' Columns without a unit (name, shape, n-value, Hw/D) get an empty unit cell so the unit
        ' row stays blank there.
        ResultsGrid(1, 0) = ""
        ResultsGrid(1, 1) = "(" & UnitFeet & ")"
        ResultsGrid(1, 2) = ""
        ResultsGrid(1, 3) = "(" & UnitFeet & ")"
        ResultsGrid(1, 4) = "(" & UnitFeet & ")"
        ResultsGrid(1, 5) = ""
        ResultsGrid(1, 6) = "(" & UnitFeet & ")"
        ResultsGrid(1, 7) = ""
        ResultsGrid(1, 8) = "(" & UnitFeet & ")"

        ResultsGrid(1, 9) = "(" & UnitQ & ")"
        ResultsGrid(1, 10) = "(" & UnitQ & ")"
        ResultsGrid(1, 11) = "(" & UnitQ & ")"

        ResultsGrid(1, 12) = "(" & UnitFeet & ")"
        ResultsGrid(1, 13) = "(" & UnitFeet & ")"
        ResultsGrid(1, 14) = "(" & UnitVel & ")"
        ResultsGrid(1, 15) = "(" & UnitFeet & ")"

        ResultsGrid(1, 16) = "(" & UnitFeet & ")"
        ResultsGrid(1, 17) = "(" & UnitFeet & ")"
        ResultsGrid(1, 18) = "(" & UnitVel & ")"
        ResultsGrid(1, 19) = "(" & UnitFeet & ")"

        ResultsGrid(1, 20) = "(" & UnitFeet & ")"
        ResultsGrid(1, 21) = ""

        ResultsGrid.Rows(0).Background = ResultsGrid.ColumnHeaderBackground
        ResultsGrid.Rows(1).Background = ResultsGrid.ColumnHeaderBackground
        ResultsGrid.Rows.Frozen = 2

        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).MinWidth = 1
        ResultsGrid.Columns(ResultsGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

    End Sub


    ''' <summary>
    ''' Each report button only sets ReportNumber (0 for ButResultsStd, 1 for ButResultsBr, 2 for
    ''' ButResultsCulv, 3 for ButResultsWeir) and leaves building the view to UpdateResultsGrids.
    ''' </summary>
    Private Sub ButResultsStd_Click(sender As Object, e As Windows.RoutedEventArgs) Handles ButResultsStd.Click
        ReportNumber = 0
        UpdateResultsGrids()
    End Sub

    Private Sub ButResultsBr_Click(sender As Object, e As Windows.RoutedEventArgs) Handles ButResultsBr.Click
        ReportNumber = 1
        UpdateResultsGrids()
    End Sub

    Private Sub ButResultsCulv_Click(sender As Object, e As Windows.RoutedEventArgs) Handles ButResultsCulv.Click
        ReportNumber = 2
        UpdateResultsGrids()
    End Sub

    Private Sub ButResultsWeir_Click(sender As Object, e As Windows.RoutedEventArgs) Handles ButResultsWeir.Click
        ReportNumber = 3
        UpdateResultsGrids()
    End Sub

    Private Sub ButResultsOrder_Click(sender As Object, e As Windows.RoutedEventArgs) Handles ButResultsOrder.Click
        ' Toggles ReverseRep on each press, then refreshes so the current report is redrawn with
        ' the flag flipped.
        If ReverseRep = False Then
            ReverseRep = True
        Else
            ReverseRep = False
        End If
        UpdateResultsGrids()
    End Sub

    Private Sub ResultsGrid_Click(sender As Object, e As Input.MouseButtonEventArgs) Handles ResultsGrid.Click
        Dim Sei As Integer
        ' The top row of the selection decides the section. Val reads column 0 and yields 0 for
        ' the label row, the unit row and empty rows, and any number outside 1 to TotSec is also
        ' set to 0.
        Sei = ResultsGrid.Selection.TopRow
        SecNo = Val(ResultsGrid(Sei, 0))
        If SecNo < 1 Or SecNo > TotSec Then SecNo = 0
        SetupSectionInputGrid()
        ' Marking the event handled stops it routing further once the section input grid has been
        ' refreshed.
        e.Handled = True
    End Sub

    Private Sub ResultsGrid_DoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles ResultsGrid.DoubleClick
        ' Drill-down works only from report 0, where the chosen section's type picks report 1, 2
        ' or 3. Any other type leaves the report unchanged. Example: double-clicking a row whose
        ' column 0 reads 5, with SectionType(5) = "Culvert", switches to report 2.
        If ReportNumber = 0 Then
            Dim Sei As Integer
            Sei = ResultsGrid.Selection.TopRow
            SecNo = Val(ResultsGrid(Sei, 0))
            ' An invalid row falls back to SecNo 0, so SectionType(0) decides the case for clicks
            ' on label or empty rows.
            If SecNo < 1 Or SecNo > TotSec Then SecNo = 0
            Select Case SectionType(SecNo)
                Case "Bridge"
                    ReportNumber = 1
                    UpdateResultsGrids()
                Case "Culvert"
                    ReportNumber = 2
                    UpdateResultsGrids()
                Case "Weir"
                    ReportNumber = 3
                    UpdateResultsGrids()
            End Select
        End If
    End Sub

End Class
