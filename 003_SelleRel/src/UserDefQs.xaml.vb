' Edits a list of user-defined flows, each with a description, for one culvert or one channel. The
' shared UserDefQOrigin value picks which, and CulvNo or ChannelNumber picks the item. On load the
' grid is rebuilt with MaxUserQs numbered rows and two header rows, then filled from the shared
' 1-based ID and flow arrays. Clearing, inserting and deleting rows change only the grid; the
' arrays are written only when OK is pressed, and Cancel closes without writing back. The context
' menu's insert and delete act on the row recorded by the last grid click.
Imports System.Windows
Imports System.Windows.Input
Imports C1.WPF.FlexGrid

Public Class UserDefQs
    ''' <summary>
    ''' Top row of the selection at the last grid click, read by the insert and delete handlers; it
    ''' stays 0 until a click happens.
    ''' </summary>
    Dim SelRow As Integer

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim ScreenHeight, ScreenWidth As Double
        ScreenHeight = SystemParameters.WorkArea.Height
        ScreenWidth = SystemParameters.WorkArea.Width
        WindowState = WindowState.Normal
        ' Centres the window horizontally and places it 30% of the way down the spare height, e.g.
        ' a 1000-high work area and a 600-high window give Top 120. If the window is larger than
        ' the work area, an offset goes negative and screen centring is used instead.
        Left = (ScreenWidth - Width) / 2
        Top = (ScreenHeight - Height) * .3
        If Top < 0 Or Left < 0 Then
            WindowStartupLocation = WindowStartupLocation.CenterScreen
        End If


    End Sub

    Private Sub ClearBut_Click(sender As Object, e As RoutedEventArgs) Handles ClearBut.Click
        For ItemIndex = 1 To MaxUserQs
            ' Grid rows are 0-based while the loop counter is 1-based. Only the grid is blanked;
            ' the stored flows keep their values until OK is pressed.
            DefQGrid(ItemIndex - 1, 0) = ""
            DefQGrid(ItemIndex - 1, 1) = ""
        Next
        DefQGrid.Select(0, 0)
    End Sub


    Private Sub UserDefQs_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        DefQGrid.ItemsSource = Nothing
        DefQGrid.RowHeaders.Rows.Clear()
        DefQGrid.ColumnHeaders.Columns.Clear()
        DefQGrid.Rows.Clear()
        DefQGrid.Columns.Clear()


        For ItemIndex = 1 To 2
            DefQGrid.Columns.Add(New Column())
        Next

        ' Adds a second header row beside the existing one, because SetupDefQGrid writes the unit
        ' label into header row 1.
        DefQGrid.ColumnHeaders.Rows.Add(New Row())

        SetupDefQGrid()

    End Sub

    Sub SetupDefQGrid()

        DefQGrid.Rows.Clear()

        'SET COL and ROW HEADERS
        With DefQGrid.RowHeaders
            .Columns(0).Width = New GridLength(30)
            CType(.Columns(0), RowCol).HorizontalAlignment = HorizontalAlignment.Center
        End With

        'ROW HEADERS
        For ItemIndex = 1 To MaxUserQs
            DefQGrid.Rows.Add(New Row())
            ' Row headers show 1-based numbers that match the shared array index.
            DefQGrid.RowHeaders(ItemIndex - 1, 0) = Format(ItemIndex, "0")
        Next

        'MARQUEE BORDER
        DefQGrid.Marquee.StrokeThickness = 1
        DefQGrid.IsReadOnly = False

        'HEADERS
        With DefQGrid
            .ColumnHeaders.Rows(0).Height = "22"
            CType(.ColumnHeaders.Rows(0), RowCol).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Description"
            .ColumnHeaders(0, 1) = "Flow"
            .ColumnHeaders.Rows(1).Height = "22"
            CType(.ColumnHeaders.Rows(1), RowCol).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(1, 0) = ""
            ' UnitQ supplies the flow unit shown under the Flow heading.
            .ColumnHeaders(1, 1) = "(" + UnitQ + ")"

            .Columns(0).Width = New GridLength(175) 'description column
            CType(.Columns(0), RowCol).HorizontalAlignment = HorizontalAlignment.Center
            CType(.Columns(1), RowCol).HorizontalAlignment = HorizontalAlignment.Center
        End With
        'make last column fill
        DefQGrid.Columns(DefQGrid.Columns.Count - 1).MinWidth = 50
        ' Star width makes the Flow column take whatever width is left after the 175-wide
        ' description column.
        DefQGrid.Columns(DefQGrid.Columns.Count - 1).Width = New System.Windows.GridLength(1, GridUnitType.Star)

        UpdateDefQGrid()

        DefQGrid.Select(0, 0)


    End Sub

    Sub UpdateDefQGrid()

        ' Any origin other than these two leaves every row blank.
        Select Case UserDefQOrigin

            Case "Culvert"

                For ItemIndex = 1 To MaxUserQs
                    DefQGrid(ItemIndex - 1, 0) = CuUserQsID(ItemIndex, CulvNo)
                    ' A stored flow of exactly zero is shown as an empty cell, so zero and blank
                    ' entries look the same.
                    If CuUserQs(ItemIndex, CulvNo) = 0.0 Then
                        DefQGrid(ItemIndex - 1, 1) = ""
                    Else
                        DefQGrid(ItemIndex - 1, 1) = Format(CuUserQs(ItemIndex, CulvNo), UnitFormat)
                    End If
                Next

            Case "Channel"

                For ItemIndex = 1 To MaxUserQs
                    DefQGrid(ItemIndex - 1, 0) = ChUserQsID(ItemIndex, ChannelNumber)
                    If ChUserQs(ItemIndex, ChannelNumber) = 0.0 Then
                        DefQGrid(ItemIndex - 1, 1) = ""
                    Else
                        DefQGrid(ItemIndex - 1, 1) = Format(ChUserQs(ItemIndex, ChannelNumber), UnitFormat)
                    End If
                Next
        End Select

    End Sub

    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click

        Select Case UserDefQOrigin

            Case "Culvert"

                For ItemIndex = 1 To MaxUserQs
                    CuUserQsID(ItemIndex, CulvNo) = DefQGrid(ItemIndex - 1, 0)
                    ' A blank cell parses to 0, which UpdateDefQGrid later shows as blank; a
                    ' negative value is clamped to 0 on the next line.
                    CuUserQs(ItemIndex, CulvNo) = ParseFlow(DefQGrid(ItemIndex - 1, 1))
                    If CuUserQs(ItemIndex, CulvNo) < 0 Then CuUserQs(ItemIndex, CulvNo) = 0
                Next

            Case "Channel"

                For ItemIndex = 1 To MaxUserQs
                    ChUserQsID(ItemIndex, ChannelNumber) = DefQGrid(ItemIndex - 1, 0)
                    ChUserQs(ItemIndex, ChannelNumber) = ParseFlow(DefQGrid(ItemIndex - 1, 1))
                    If ChUserQs(ItemIndex, ChannelNumber) < 0 Then ChUserQs(ItemIndex, ChannelNumber) = 0
                Next

        End Select

        Close()


    End Sub

    ''' <summary>
    ''' Tries a current-culture number parse first. If that fails, Val reads the leading numeric
    ''' characters, so "12.5 cfs" gives 12.5 and text with no leading digits gives 0.
    ''' </summary>
    Friend Shared Function ParseFlow(Text As Object) As Double
        Dim Result As Double
        If Double.TryParse(Convert.ToString(Text), Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, Result) Then Return Result
        Return Val(Text)
    End Function

    Private Sub CancelBut_Click(sender As Object, e As RoutedEventArgs) Handles CancelBut.Click
        ' Closes without copying the grid back, so any edits are discarded.
        Close()
    End Sub

    Private Sub MenuInsertRow_Click(sender As Object, e As RoutedEventArgs) Handles MenuInsertRow.Click

        Dim S1, S2 As String

        ' ZCoord is declared outside this class and is overwritten here.
        ZCoord = SelRow
        ' On the last row there is nothing below to shift into, so the insert is skipped; the menu
        ' already reads Cannot Insert in that case.
        If ZCoord + 1 >= DefQGrid.Rows.Count Then Exit Sub

        ' Copies bottom-up so each row is read before it is overwritten, and the last row's
        ' contents are dropped. E.g. with 10 rows and row 3 selected, row 9 receives row 8 and so
        ' on down to row 4 receiving row 3, then row 3 is blanked.
        For ItemIndex = DefQGrid.Rows.Count - 1 To (ZCoord + 1) Step -1
            S1 = DefQGrid(ItemIndex - 1, 0)
            S2 = DefQGrid(ItemIndex - 1, 1)
            DefQGrid(ItemIndex, 0) = S1
            DefQGrid(ItemIndex, 1) = S2
        Next
        DefQGrid(ZCoord, 0) = ""
        DefQGrid(ZCoord, 1) = ""
        DefQGrid.Select(ZCoord, 0)

    End Sub

    Private Sub DefQGrid_Click(sender As Object, e As MouseButtonEventArgs) Handles DefQGrid.Click

        ' Menu headers use 1-based row numbers, so SelRow 3 reads as Row 4.
        SelRow = DefQGrid.Selection.TopRow
        If (SelRow + 1) < DefQGrid.Rows.Count Then
            MenuInsertRow.Header = "Insert new row above Row " + Format(SelRow + 1, "0")
        Else
            MenuInsertRow.Header = "Cannot Insert"
        End If
        MenuDeleteRow.Header = "Delete Row " + Format(SelRow + 1, "0")

    End Sub

    Private Sub MenuDeleteRow_Click(sender As Object, e As RoutedEventArgs) Handles MenuDeleteRow.Click

        Dim S1, S2 As String
        ZCoord = SelRow + 1
        ' Shifts rows up top-down, starting with the row below the selection, which overwrites the
        ' selected row. E.g. with 10 rows and row 3 selected, rows 4 to 9 move to rows 3 to 8 and
        ' row 9 is blanked.
        For ItemIndex = ZCoord To DefQGrid.Rows.Count - 1
            S1 = DefQGrid(ItemIndex, 0)
            S2 = DefQGrid(ItemIndex, 1)
            DefQGrid(ItemIndex - 1, 0) = S1
            DefQGrid(ItemIndex - 1, 1) = S2
        Next
        ZCoord = DefQGrid.Rows.Count - 1
        DefQGrid(ZCoord, 0) = ""
        DefQGrid(ZCoord, 1) = ""
        ' Selects the row above the deleted one, or row 0 when the first row was deleted.
        DefQGrid.Select(Math.Max(SelRow - 1, 0), 0)


    End Sub

    Private Sub MenuCopyGrid_Click(sender As Object, e As RoutedEventArgs) Handles MenuCopyGrid.Click

        ' Switches to cell mode so the whole data range can be selected and copied to the
        ' clipboard, then sets the selection mode to None.
        DefQGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.Cell
        DefQGrid.Select(0, 0, DefQGrid.Rows.Count - 1, DefQGrid.Columns.Count - 1)
        DefQGrid.Copy()
        DefQGrid.SelectionMode = C1.WPF.FlexGrid.SelectionMode.None

    End Sub
End Class
