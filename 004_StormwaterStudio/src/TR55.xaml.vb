' Edits the time-of-concentration inputs for the current line (LineNo) in three segments, A, B and
' C, across sheet flow, shallow concentrated flow and channel flow, and shows each travel time and
' the totals. On load the window builds a fixed 21-row grid, SetUpTR55Grid fills the input rows
' from the shared arrays indexed (LineNo, 1..3), and ComputeTc writes the times. ComputeTc reads
' only the arrays, not the grid, so typed values count only after OK copies them back. OK then
' recomputes, stores the total in InTm(LineNo), and redraws the inputs.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class TR55
    ''' <summary>
    ''' Times for the segment being processed in ComputeTc; the Totals row for a column adds the
    ''' three values from that same loop pass.
    ''' </summary>
    Dim SheetTT, ShallowTT, ChannelTT As Single
    ''' <summary>
    ''' Surface-type pickers for segments A, B and C; SetUpTR55Grid replaces them with new instances
    ''' on every call.
    ''' </summary>
    Dim cmbA As New ComboBox
    Dim cmbB As New ComboBox
    Dim cmbC As New ComboBox
    ''' <summary>
    ''' The row that was selected before the current selection change. SelectionChanging sets it and
    ''' SelectionChanged reads it to tell whether the cursor moved up or down.
    ''' </summary>
    Dim LastRow As Integer

    Public Sub New()
        InitializeComponent()
        Dim WorkHeight As Double = SystemParameters.WorkArea.Height
        Dim WorkWidth As Double = SystemParameters.WorkArea.Width
        Me.Width = 550
        Me.Height = 610
        WindowState = System.Windows.WindowState.Normal
        ' Centres the window horizontally and places it 40% of the way down the free space. For a
        ' 1080-high work area, Top = (1080 - 610) * 0.4 = 188. If the work area is smaller than
        ' the window, the negative offset makes it fall back to CenterScreen.
        Left = (WorkWidth - Me.Width) * 0.5
        Top = (WorkHeight - Me.Height) * 0.4
        If Top < 0 Or Left < 0 Then WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen
    End Sub

    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click
        Close()
    End Sub

    Private Sub TR55_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        IncludeTR55Chk.IsChecked = IncludeTR55
        TR55Grid.ItemsSource = Nothing
        TR55Grid.RowHeaders.Rows.Clear()
        TR55Grid.ColumnHeaders.Columns.Clear()
        TR55Grid.Rows.Clear()
        TR55Grid.Columns.Clear()

        ' Columns 0 to 2 hold segments A, B and C; column 3 holds the row totals.
        For CursorX = 1 To 4
            TR55Grid.Columns.Add(New C1.WPF.FlexGrid.Column)
        Next CursorX

        ' The row layout every other method indexes by number: group 0, sheet rows 1-6, group 7,
        ' shallow rows 8-11, group 12, channel rows 13-18, group 19, and the totals at row 20.
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.GroupRow)
        TR55Grid.Rows.Add(New C1.WPF.FlexGrid.Row)

        SetUpTR55Grid()
        ComputeTc()

        ' With a zero total, all sections stay open so data can be entered. Otherwise the Sheet,
        ' Shallow and Channel groups collapse when their column-3 subtotal is zero. The Totals
        ' group at row 19 is not handled here.
        If InTm(LineNo) = 0 Then
            For Each g As C1.WPF.FlexGrid.GroupRow In TR55Grid.Rows.OfType(Of C1.WPF.FlexGrid.GroupRow)()
                g.IsCollapsed = False
            Next
        Else
            For Each g As C1.WPF.FlexGrid.GroupRow In TR55Grid.Rows.OfType(Of C1.WPF.FlexGrid.GroupRow)()
                Select Case g.Index
                    Case 0
                        ' Val of the formatted subtotal, for example "0.00", gives 0, which
                        ' collapses the group.
                        If Val(TR55Grid(6, 3)) > 0 Then
                            g.IsCollapsed = False
                        Else
                            g.IsCollapsed = True
                        End If
                    Case 7
                        If Val(TR55Grid(11, 3)) > 0 Then
                            g.IsCollapsed = False
                        Else
                            g.IsCollapsed = True
                        End If
                    Case 12
                        If Val(TR55Grid(18, 3)) > 0 Then
                            g.IsCollapsed = False
                        Else
                            g.IsCollapsed = True
                        End If
                End Select

            Next
        End If


    End Sub

    ''' <summary>
    ''' Lays out headings, widths and read-only rows, puts a surface combo in each segment cell of
    ''' row 10, and copies the stored inputs for LineNo into the grid. It is called on load and
    ''' after every OK, and it does not touch the computed rows 6, 11, 18 and 20.
    ''' </summary>
    Sub SetUpTR55Grid()
        With TR55Grid
            With .RowHeaders
                .Columns(0).Width = New GridLength(172)
                .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
            End With

            For CursorX = 1 To 3
                .Columns(CursorX - 1).Width = New GridLength(85)
                .Columns(CursorX - 1).HorizontalAlignment = HorizontalAlignment.Center
            Next CursorX
            .Columns(3).HorizontalAlignment = HorizontalAlignment.Center

            With .ColumnHeaders
                .Rows(0).Height = "30"
                .Rows(0).HorizontalAlignment = HorizontalAlignment.Center
                TR55Grid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center
                .Item(0, 0) = "A"
                .Item(0, 1) = "B"
                .Item(0, 2) = "C"
                .Item(0, 3) = "Tc (min)"
            End With

            With .RowHeaders
                .Item(1, 0) = "Description"
                .Item(2, 0) = "Manning's n-value"
                ' The heading shows the MaxSheetDist limit, which OkBut_Click enforces by
                ' clamping.
                .Item(3, 0) = "Flow length (" & UnitFeet & ", " & Format(MaxSheetDist, "0") & " max)"
                .Item(4, 0) = "Two-yr 24-hr rain (" & UnitIn & ")"
                .Item(5, 0) = "Land Slope (%)"
                .Item(6, 0) = "Sheet Flow Time (min)"

                .Item(8, 0) = "Flow length (" & UnitFeet & ")"
                .Item(9, 0) = "Watercourse slope (%)"
                .Item(10, 0) = "Surface description"
                .Item(11, 0) = "Shallow Conc Flow Time (min)"

                .Item(13, 0) = "X-sectional area (" & UnitArea & ")"
                .Item(14, 0) = "Wetted perimiter (" & UnitFeet & ")"
                .Item(15, 0) = "Channel slope (%)"
                .Item(16, 0) = "Manning's n-value"
                .Item(17, 0) = "Flow length (" & UnitFeet & ")"
                .Item(18, 0) = "Channel Flow Time (min)"

                .Item(20, 0) = "Segment Totals (min)"
            End With

            ' Rows 6, 11, 18 and 20 show computed times. Row 10 hosts the combos, so its text
            ' cells are locked.
            .Rows(6).IsReadOnly = True
            .Rows(6).Background = New System.Windows.Media.SolidColorBrush(Colors.WhiteSmoke)
            .Rows(10).IsReadOnly = True
            .Rows(11).IsReadOnly = True
            .Rows(11).Background = New System.Windows.Media.SolidColorBrush(Colors.WhiteSmoke)
            .Rows(18).IsReadOnly = True
            .Rows(18).Background = New System.Windows.Media.SolidColorBrush(Colors.WhiteSmoke)

            .Rows(20).IsReadOnly = True
            .Rows(20).FontWeight = FontWeights.Bold
            .Rows(20).Background = New System.Windows.Media.SolidColorBrush(Colors.WhiteSmoke)

            .Columns(3).FontWeight = FontWeights.Bold
            .Columns(3).IsReadOnly = True
            .Columns(3).Background = New System.Windows.Media.SolidColorBrush(Colors.WhiteSmoke)

            .GridLinesVisibility = C1.WPF.FlexGrid.GridLinesVisibility.All

            cmbA = New ComboBox
            ' The negative left and right margins let each combo fill its cell width.
            cmbA.Margin = New Thickness(-4, 1, -4, 1)
            cmbA.Items.Add("Paved")
            cmbA.Items.Add("Unpaved")
            .Item(10, 0) = cmbA
            cmbA.SelectedIndex = 0


            cmbB = New ComboBox
            cmbB.Margin = New Thickness(-4, 1, -4, 1)
            cmbB.Items.Add("Paved")
            cmbB.Items.Add("Unpaved")
            .Item(10, 1) = cmbB
            cmbB.SelectedIndex = 0

            cmbC = New ComboBox
            cmbC.Margin = New Thickness(-4, 1, -4, 1)
            cmbC.Items.Add("Paved")
            cmbC.Items.Add("Unpaved")
            .Item(10, 2) = cmbC
            cmbC.SelectedIndex = 0

            .CellFactory = New MyCellFactory

            .Item(0, 0) = "Sheet Flow"
            .Item(7, 0) = "Shallow Concentrated Flow"
            .Item(12, 0) = "Channel Flow"
            .Item(19, 0) = "Totals"

            ' The stored arrays are indexed 1 to 3 by segment while grid columns are 0 to 2, hence
            ' ColumnIndex = X + 1.
            For X As Integer = 0 To 2
                ColumnIndex = X + 1
                .Item(1, X) = SheetDescr(LineNo, ColumnIndex)
                .Item(2, X) = Format(SheetNv(LineNo, ColumnIndex), "0.000")
                .Item(3, X) = Format(SheetFl(LineNo, ColumnIndex), UnitFormatB)
                ' When no rainfall is stored, the cell shows Intensity(2, 1440) * 24 instead. This
                ' value is only displayed, and it becomes stored when OK reads the cell back.
                If SheetPrecip(LineNo, ColumnIndex) = 0 Then
                    .Item(4, X) = Format(Intensity(2, 1440) * 24, PrecipFormat)
                Else
                    .Item(4, X) = Format(SheetPrecip(LineNo, ColumnIndex), PrecipFormat)
                End If
                .Item(5, X) = Format(SheetSlope(LineNo, ColumnIndex), UnitFormatB)

                .Item(8, X) = Format(ShallowFl(LineNo, ColumnIndex), UnitFormatB)
                .Item(9, X) = Format(ShallowSlope(LineNo, ColumnIndex), UnitFormatB)
                ' Any surface text other than "Paved" or "Unpaved" leaves the combo at index 0,
                ' Paved.
                Select Case ShallowSurface(LineNo, ColumnIndex)
                    Case "Paved"
                        Select Case ColumnIndex
                            Case 1
                                cmbA.SelectedIndex = 0
                            Case 2
                                cmbB.SelectedIndex = 0
                            Case 3
                                cmbC.SelectedIndex = 0
                        End Select
                    Case "Unpaved"
                        Select Case ColumnIndex
                            Case 1
                                cmbA.SelectedIndex = 1
                            Case 2
                                cmbB.SelectedIndex = 1
                            Case 3
                                cmbC.SelectedIndex = 1
                        End Select
                    Case Else
                End Select

                .Item(13, X) = Format(ChannelArea(LineNo, ColumnIndex), UnitFormatB)
                .Item(14, X) = Format(ChannelWp(LineNo, ColumnIndex), UnitFormatB)
                .Item(15, X) = Format(ChannelSlope(LineNo, ColumnIndex), UnitFormatB)
                .Item(16, X) = Format(ChannelNv(LineNo, ColumnIndex), "0.000")
                .Item(17, X) = Format(ChannelFl(LineNo, ColumnIndex), UnitFormatB)
            Next X

            ' The totals column stretches to fill the remaining width.
            .Columns(.Columns.Count - 1).MinWidth = 1
            .Columns(.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

            .Marquee.StrokeThickness = 1
            .Select(-1, -1, False)
        End With
    End Sub

    ''' <summary>
    ''' For each segment, computes the sheet, shallow and channel times in minutes from the stored
    ''' arrays and writes them to rows 6, 11 and 18 and the segment total to row 20. It then writes
    ''' the section sums to column 3 and saves the overall total in InTm(LineNo).
    ''' </summary>
    Sub ComputeTc()
        Dim SheetTime As Single = 0
        Dim ShallowTime As Single = 0
        Dim ChannelTime As Single = 0

        For CursorX = 1 To 3
            ' Positive rainfall and slope are required to avoid dividing by zero; otherwise the
            ' sheet time is 0.
            If SheetPrecip(LineNo, CursorX) > 0 And SheetSlope(LineNo, CursorX) > 0 Then
                ' Time in hours is 0.007 * (n * L)^0.8 / (P^0.5 * s^0.4), with slope converted
                ' from percent, then multiplied by 60 to give minutes. Example: n = 0.011, L =
                ' 100, P = 3, slope 2%. Then 0.007 * 1.1^0.8 is about 0.00755, divided by (1.732 *
                ' 0.209) gives about 0.0209 h, or about 1.25 min.
                SheetTT = 0.007 * (SheetNv(LineNo, CursorX) * SheetFl(LineNo, CursorX)) ^ 0.8
                SheetTT = SheetTT / ((SheetPrecip(LineNo, CursorX)) ^ 0.5 * (SheetSlope(LineNo, CursorX) / 100) ^ 0.4)
                SheetTT *= 60
            Else
                SheetTT = 0
            End If
            TR55Grid(6, CursorX - 1) = Format(SheetTT, "0.00")
            SheetTime += SheetTT

            Dim Lamda, Vel As Single

            ' Lamda is the velocity, the surface coefficient times the square root of the slope
            ' fraction. Any surface other than "Paved", including an empty one, uses the unpaved
            ' coefficient. Example: unpaved at 1% gives 16.1345 * 0.1, about 1.61, so a 500-long
            ' path takes 500 / (60 * 1.61), about 5.2 min.
            Select Case ShallowSurface(LineNo, CursorX)
                Case "Paved"
                    Lamda = 20.3282 * (ShallowSlope(LineNo, CursorX) / 100) ^ 0.5
                Case Else
                    Lamda = 16.1345 * ((ShallowSlope(LineNo, CursorX) / 100) ^ 0.5)
            End Select
            If Lamda > 0 Then
                ShallowTT = ShallowFl(LineNo, CursorX) / (60 * Lamda)
            Else
                ShallowTT = 0
            End If
            TR55Grid(11, CursorX - 1) = Format(ShallowTT, "0.00")
            ShallowTime += ShallowTT


            ' Despite its name, Vel here holds the hydraulic radius, area divided by wetted
            ' perimeter. It is 0 when no perimeter is given.
            If ChannelWp(LineNo, CursorX) > 0 Then
                Vel = ChannelArea(LineNo, CursorX) / ChannelWp(LineNo, CursorX)
            Else
                Vel = 0
            End If
            If Vel > 0 And ChannelNv(LineNo, CursorX) > 0 Then
                ' Manning velocity is ManningCoefficient * R^0.67 * S^0.5 / n. For example, R = 1,
                ' S = 1% and n = 0.05 give 2 * ManningCoefficient.
                Lamda = ManningCoefficient * Vel ^ 0.67 * (ChannelSlope(LineNo, CursorX) / 100) ^ 0.5
                Lamda /= ChannelNv(LineNo, CursorX)
            Else
                Lamda = 0
            End If
            ' A zero velocity, from missing slope, area or n, yields zero time rather than a
            ' division by zero.
            If Lamda > 0 Then
                ChannelTT = ChannelFl(LineNo, CursorX) / (60 * Lamda)
            Else
                ChannelTT = 0
            End If
            TR55Grid(18, CursorX - 1) = Format(ChannelTT, "0.00")
            ChannelTime += ChannelTT
            TR55Grid(20, CursorX - 1) = Format(SheetTT + ShallowTT + ChannelTT, "0.00")
        Next CursorX
        ' The grand total is clamped at zero because negative inputs, such as a negative flow
        ' length, can produce negative times.
        InTm(LineNo) = (ChannelTime + SheetTime + ShallowTime)
        If InTm(LineNo) < 0 Then InTm(LineNo) = 0

        TR55Grid(6, 3) = Format(SheetTime, "0.00")
        TR55Grid(11, 3) = Format(ShallowTime, "0.00")
        TR55Grid(18, 3) = Format(ChannelTime, "0.00")
        ' The grand total is shown to one decimal, while the other times use two.
        TR55Grid(20, 3) = Format(InTm(LineNo), "0.0")
    End Sub

    ''' <summary>
    ''' Copies every input cell back into the arrays. Val turns blank or non-numeric text into 0.
    ''' The handler then recomputes, and only after that redraws the inputs with SetUpTR55Grid, so
    ''' the clamped and reformatted values appear. The window stays open.
    ''' </summary>
    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        For X As Integer = 0 To 2
            ColumnIndex = X + 1
            SheetDescr(LineNo, ColumnIndex) = CStr(TR55Grid(1, X))
            SheetNv(LineNo, ColumnIndex) = Val(TR55Grid(2, X))
            SheetFl(LineNo, ColumnIndex) = Val(TR55Grid(3, X))
            ' A sheet length above MaxSheetDist is stored as MaxSheetDist, and the following
            ' SetUpTR55Grid shows the clamped value.
            If SheetFl(LineNo, ColumnIndex) > MaxSheetDist Then SheetFl(LineNo, ColumnIndex) = MaxSheetDist
            SheetPrecip(LineNo, ColumnIndex) = Val(TR55Grid(4, X))
            SheetSlope(LineNo, ColumnIndex) = Val(TR55Grid(5, X))

            ShallowFl(LineNo, ColumnIndex) = Val(TR55Grid(8, X))
            ShallowSlope(LineNo, ColumnIndex) = Val(TR55Grid(9, X))
            ' Starts as "Paved" and is then replaced by the matching combo's selected string.
            Dim LB As String = "Paved"
            Select Case X
                Case 0
                    LB = cmbA.SelectedItem
                Case 1
                    LB = cmbB.SelectedItem
                Case 2
                    LB = cmbC.SelectedItem
            End Select
            ShallowSurface(LineNo, ColumnIndex) = LB

            ChannelArea(LineNo, ColumnIndex) = Val(TR55Grid(13, X))
            ChannelWp(LineNo, ColumnIndex) = Val(TR55Grid(14, X))
            ChannelSlope(LineNo, ColumnIndex) = Val(TR55Grid(15, X))
            ChannelNv(LineNo, ColumnIndex) = Val(TR55Grid(16, X))
            ChannelFl(LineNo, ColumnIndex) = Val(TR55Grid(17, X))
        Next X
        ComputeTc()
        SetUpTR55Grid()
    End Sub

    ''' <summary>
    ''' After confirmation, blanks every input cell, resets the surfaces to Paved, and runs the OK
    ''' logic so the zeros are stored and the times recomputed. Because the rainfall is now 0, the
    ''' redraw shows the default rainfall again. Cancel leaves everything unchanged.
    ''' </summary>
    Private Sub ClearBut_Click(sender As Object, e As RoutedEventArgs) Handles ClearBut.Click
        Msg = "Clear this table?"
        Dim result As Object = MessageBox.Show(Msg, "Clear Table", MessageBoxButton.OKCancel, MessageBoxImage.Question)
        If result = vbCancel Then Exit Sub
        For X As Integer = 0 To 2
            TR55Grid(1, X) = ""
            TR55Grid(2, X) = ""
            TR55Grid(3, X) = ""
            TR55Grid(4, X) = ""
            TR55Grid(5, X) = ""

            TR55Grid(8, X) = ""
            TR55Grid(9, X) = ""
            cmbA.SelectedIndex = 0
            cmbB.SelectedIndex = 0
            cmbC.SelectedIndex = 0

            TR55Grid(13, X) = ""
            TR55Grid(14, X) = ""
            TR55Grid(15, X) = ""
            TR55Grid(16, X) = ""
            TR55Grid(17, X) = ""
        Next
        OkBut_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Keeps the cursor off the totals column and off rows 0, 6, 7, 11, 12 and 18 by stepping one
    ''' row in the direction of travel. Rows 0 and 18 always step down and up respectively. When the
    ''' Select call raises these events again the step repeats, so moving down from row 5 passes 6
    ''' and 7 and lands on 8, and moving up from 8 lands on 5.
    ''' </summary>
    Private Sub TR55Grid_SelectionChanged(ByVal sender As Object, ByVal e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles TR55Grid.SelectionChanged
        Dim R As Integer = TR55Grid.Selection.TopRow
        Dim C As Integer = TR55Grid.Selection.Column
        If C = 3 Then
            C = 2
            TR55Grid.Select(R, C)
        End If
        If R = 0 Or R = 6 Or R = 7 Or R = 11 Or R = 12 Or R = 18 Then
            Select Case R
                Case 0
                    TR55Grid.Select(R + 1, C)
                    R += 1
                Case 18
                    TR55Grid.Select(R - 1, C)
                    R -= 1
                Case Is > LastRow
                    TR55Grid.Select(R + 1, C)
                    R += 1
                Case Else
                    TR55Grid.Select(R - 1, C)
                    R -= 1
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Records the row before it changes, for the direction test in SelectionChanged.
    ''' </summary>
    Private Sub TR55Grid_SelectionChanging(ByVal sender As Object, ByVal e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles TR55Grid.SelectionChanging
        LastRow = TR55Grid.Selection.TopRow
    End Sub

    Private Sub PrintBut_Click(sender As Object, e As RoutedEventArgs) Handles PrintBut.Click
        ' The flag is set only while the modal report window is open, because ShowDialog blocks
        ' until it closes and the flag is cleared afterwards.
        Report.TcWorkSheets = True
        Dim PForm As New CompositeReportWindow
        PForm.ShowDialog()
        Report.TcWorkSheets = False
    End Sub

    Private Sub IncludeTR55Chk_Click(sender As Object, e As RoutedEventArgs) Handles IncludeTR55Chk.Click
        ' Writes the shared IncludeTR55 flag at once, without waiting for OK.
        IncludeTR55 = IncludeTR55Chk.IsChecked.Value
    End Sub
End Class
