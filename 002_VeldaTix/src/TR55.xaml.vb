' Shows a window for building a time of concentration from three flow segments (A, B, C), each
' with sheet, shallow concentrated and channel flow. The values live in shared arrays indexed by
' HNo and segment number 1–3. SetUpTR55Grid copies those arrays into a FlexGrid, and ComputeTc
' derives travel times from the arrays into read-only rows and stores the sum in Tc(HNo).
' OkBut_Click runs in the order grid, then arrays, then ComputeTc, then SetUpTR55Grid. Edits made
' in the grid have no effect on the results until OK is pressed.
Imports System.Windows
Imports C1.WPF.FlexGrid
Imports C1.WPF
Imports System.Windows.Media
Imports System.Windows.Controls

Public Class TR55

    ''' <summary>
    ''' These keep the travel times of the last segment processed by ComputeTc. They are used within
    ''' each loop pass to write that segment's total.
    ''' </summary>
    Dim SheetTT, ShallowTT, ChannelTT As Single
    ''' <summary>
    ''' One surface picker per segment column, hosted in row 10. SetUpTR55Grid replaces all three on
    ''' every call, so any handler or reference attached to an earlier instance is lost.
    ''' </summary>
    Dim cmbA As New ComboBox, cmbB As New ComboBox, cmbC As New ComboBox
    ''' <summary>
    ''' Set by SelectionChanging to the top row before a selection change, so SelectionChanged can
    ''' tell which way the cursor moved.
    ''' </summary>
    Dim LastRow As Integer

    Public Sub New()
        InitializeComponent()

        Dim ScreenHeight As Double = System.Windows.SystemParameters.WorkArea.Height
        Dim ScreenWidth As Double = System.Windows.SystemParameters.WorkArea.Width

        ' The window is centred horizontally and placed 40% of the way down the free vertical
        ' space. For example, a 1080-high work area gives Top = (1080 − 620) × 0.4 = 184.
        Me.Width = 565 : Me.Height = 620
        Me.WindowState = WindowState.Normal
        Me.Left = (ScreenWidth - Me.Width) * 0.5
        Me.Top = (ScreenHeight - Me.Height) * 0.4
        ' A negative Top or Left means the work area is smaller than the window, so centred
        ' startup placement is used instead.
        If Me.Top < 0 Or Me.Left < 0 Then Me.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
    End Sub

    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click
        Me.Close()
    End Sub

    Private Sub TR55_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The grid is rebuilt from scratch on every load, which gives a fixed layout that later
        ' code addresses by hard-coded row and column indices.
        TR55Grid.ItemsSource = Nothing
        TR55Grid.RowHeaders.Rows.Clear()
        TR55Grid.ColumnHeaders.Columns.Clear()
        TR55Grid.Rows.Clear()
        TR55Grid.Columns.Clear()
        ' Columns 0–2 hold segments A–C, and column 3 holds the totals across segments.
        For X = 1 To 4
            TR55Grid.Columns.Add(New Column)
        Next X
        'sheet flow
        TR55Grid.Rows.Add(New GroupRow)
        ' Layout: group row 0, sheet-flow rows 1–6, group row 7, shallow-flow rows 8–11, group row
        ' 12, channel rows 13–18, group row 19, and totals row 20. Inserting or removing a row
        ' here shifts every index used elsewhere in the class.
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New GroupRow)
        TR55Grid.Rows.Add(New Row)
        'shallow flow
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New GroupRow)
        TR55Grid.Rows.Add(New Row)
        'channel flow
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New Row)
        TR55Grid.Rows.Add(New GroupRow)
        TR55Grid.Rows.Add(New Row)

        ' Setup has to come before ComputeTc, because ComputeTc writes into rows and columns that
        ' must already exist.
        SetUpTR55Grid()

        ComputeTc()

        ' All section groups are expanded so that every input row is visible when the window
        ' opens.
        For Each gr As GroupRow In TR55Grid.Rows.OfType(Of GroupRow)()
            gr.IsCollapsed = False
        Next

    End Sub

    ''' <summary>
    ''' Labels the grid, marks computed rows read-only, installs the surface pickers and fills the
    ''' input rows from the arrays for index HNo. It does not write the computed rows 6, 11, 18 or
    ''' 20, so values already placed there by ComputeTc survive a repeat call.
    ''' </summary>
    Sub SetUpTR55Grid()
        With TR55Grid.RowHeaders
            .Columns(0).Width = New System.Windows.GridLength(172)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With

        For X = 1 To 3
            TR55Grid.Columns(X - 1).Width = New System.Windows.GridLength(90)
            TR55Grid.Columns(X - 1).HorizontalAlignment = HorizontalAlignment.Center
        Next X

        TR55Grid.Columns(3).HorizontalAlignment = HorizontalAlignment.Center

        With TR55Grid
            TR55Grid.ColumnHeaders.Rows(0).Height = "30"
            TR55Grid.ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            TR55Grid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center

            'column headers
            TR55Grid.ColumnHeaders(0, 0) = "A"
            TR55Grid.ColumnHeaders(0, 1) = "B"
            TR55Grid.ColumnHeaders(0, 2) = "C"
            TR55Grid.ColumnHeaders(0, 3) = "Tc (min)"

            'row headers
            TR55Grid.RowHeaders(1, 0) = "Description"
            TR55Grid.RowHeaders(2, 0) = "Manning's n-value"
            ' The label shows MaxSheetDist because OkBut_Click caps the stored sheet flow length
            ' at that value.
            TR55Grid.RowHeaders(3, 0) = "Flow length (" & UnitFeet & ", " & Format(MaxSheetDist, "0") & " max)"
            TR55Grid.RowHeaders(4, 0) = "Two-yr 24-hr rain (" & UnitIn & ")"
            TR55Grid.RowHeaders(5, 0) = "Land Slope (%)"
            TR55Grid.RowHeaders(6, 0) = "Sheet Flow Time (min)"
            TR55Grid.RowHeaders(8, 0) = "Flow length (" & UnitFeet & ")"
            TR55Grid.RowHeaders(9, 0) = "Watercourse slope (%)"
            TR55Grid.RowHeaders(10, 0) = "Surface description"
            TR55Grid.RowHeaders(11, 0) = "Shallow Conc Flow Time (min)"
            TR55Grid.RowHeaders(13, 0) = "X-sectional area (" & UnitArea & ")"
            TR55Grid.RowHeaders(14, 0) = "Wetted perimiter (" & UnitFeet & ")"
            TR55Grid.RowHeaders(15, 0) = "Channel slope (%)"
            TR55Grid.RowHeaders(16, 0) = "Manning's n-value"
            TR55Grid.RowHeaders(17, 0) = "Flow length (" & UnitFeet & ")"
            TR55Grid.RowHeaders(18, 0) = "Channel Flow Time (min)"
            TR55Grid.RowHeaders(20, 0) = "Segment Totals (min)"
        End With

        With TR55Grid
            ' Row 10 is read-only so that cells hosting combo boxes are not edited as text.
            .Rows(6).IsReadOnly = True
            .Rows(6).Background = New SolidColorBrush(Colors.WhiteSmoke)
            .Rows(10).IsReadOnly = True
            .Rows(11).IsReadOnly = True
            .Rows(11).Background = New SolidColorBrush(Colors.WhiteSmoke)
            .Rows(18).IsReadOnly = True
            .Rows(18).Background = New SolidColorBrush(Colors.WhiteSmoke)
            .Rows(20).IsReadOnly = True
            .Rows(20).FontWeight = FontWeights.Bold
            .Rows(20).Background = New SolidColorBrush(Colors.WhiteSmoke)

            ' Column 3 only receives totals from ComputeTc and is never read back by OkBut_Click.
            .Columns(3).FontWeight = FontWeights.Bold
            .Columns(3).IsReadOnly = True
            .Columns(3).Background = New SolidColorBrush(Colors.WhiteSmoke)

        End With

        TR55Grid.GridLinesVisibility = GridLinesVisibility.All

        'Define combo boxes for shallow flow surface type
        cmbA = New ComboBox
        cmbA.Margin = New System.Windows.Thickness(-4, 0, -4, 0)
        cmbA.Items.Add("Paved")
        cmbA.Items.Add("Unpaved")
        cmbA.Items.Add("Nearly bare")
        cmbA.Items.Add("Cultivated")
        cmbA.Items.Add("Prairie")
        cmbA.Items.Add("Min tillage")
        cmbA.Items.Add("Forest")
        TR55Grid.Item(10, 0) = cmbA
        ' Index 0 ("Paved") is the fallback. It stays selected when the stored surface text
        ' matches none of the seven items.
        cmbA.SelectedIndex = 0

        cmbB = New ComboBox
        cmbB.Margin = New System.Windows.Thickness(-4, 0, -4, 0)
        cmbB.Items.Add("Paved")
        cmbB.Items.Add("Unpaved")
        cmbB.Items.Add("Nearly bare")
        cmbB.Items.Add("Cultivated")
        cmbB.Items.Add("Prairie")
        cmbB.Items.Add("Min tillage")
        cmbB.Items.Add("Forest")
        TR55Grid.Item(10, 1) = cmbB
        cmbB.SelectedIndex = 0

        cmbC = New ComboBox
        cmbC.Margin = New System.Windows.Thickness(-4, 0, -4, 0)
        cmbC.Items.Add("Paved")
        cmbC.Items.Add("Unpaved")
        cmbC.Items.Add("Nearly bare")
        cmbC.Items.Add("Cultivated")
        cmbC.Items.Add("Prairie")
        cmbC.Items.Add("Min tillage")
        cmbC.Items.Add("Forest")
        TR55Grid.Item(10, 2) = cmbC
        cmbC.SelectedIndex = 0

        ' The custom cell factory is set after the combo boxes are placed in row 10.
        TR55Grid.CellFactory = New MyCellFactory()

        TR55Grid.Item(0, 0) = "Sheet Flow"
        TR55Grid.Item(7, 0) = "Shallow Concentrated Flow"
        TR55Grid.Item(12, 0) = "Channel Flow"
        TR55Grid.Item(19, 0) = "Totals"

        ' Grid column X maps to array segment Y = X + 1, so grid column 0 is segment 1.
        For X As Integer = 0 To 2

            Y = X + 1

            TR55Grid.Item(1, X) = SheetDescr(HNo, Y)
            TR55Grid.Item(2, X) = Format(SheetNv(HNo, Y), "0.000")
            TR55Grid.Item(3, X) = Format(SheetFl(HNo, Y), UnitFormatB)
            ' A stored rainfall of zero is shown as Precip(4, 2). The array still holds zero, so
            ' ComputeTc gives zero sheet time until OK stores the displayed value.
            If SheetPrecip(HNo, Y) = 0.0# Then
                TR55Grid.Item(4, X) = Format(Precip(4, 2), UnitFormat)
            Else
                TR55Grid.Item(4, X) = Format(SheetPrecip(HNo, Y), UnitFormat)
            End If
            TR55Grid.Item(5, X) = Format(SheetSlope(HNo, Y), UnitFormatB)
            TR55Grid.Item(8, X) = Format(ShallowFl(HNo, Y), UnitFormatB)
            TR55Grid.Item(9, X) = Format(ShallowSlope(HNo, Y), UnitFormatB)
            ' Each surface name selects the index of that name in the item list above, on the
            ' picker for segment Y.
            Select Case ShallowSurface(HNo, Y)
                Case "Paved"
                    Select Case Y
                        Case 1
                            cmbA.SelectedIndex = 0
                        Case 2
                            cmbB.SelectedIndex = 0
                        Case 3
                            cmbC.SelectedIndex = 0
                    End Select
                Case "Unpaved"
                    Select Case Y
                        Case 1
                            cmbA.SelectedIndex = 1
                        Case 2
                            cmbB.SelectedIndex = 1
                        Case 3
                            cmbC.SelectedIndex = 1
                    End Select
                Case "Nearly bare"
                    Select Case Y
                        Case 1
                            cmbA.SelectedIndex = 2
                        Case 2
                            cmbB.SelectedIndex = 2
                        Case 3
                            cmbC.SelectedIndex = 2
                    End Select
                Case "Cultivated"
                    Select Case Y
                        Case 1
                            cmbA.SelectedIndex = 3
                        Case 2
                            cmbB.SelectedIndex = 3
                        Case 3
                            cmbC.SelectedIndex = 3
                    End Select
                Case "Prairie"
                    Select Case Y
                        Case 1
                            cmbA.SelectedIndex = 4
                        Case 2
                            cmbB.SelectedIndex = 4
                        Case 3
                            cmbC.SelectedIndex = 4
                    End Select
                Case "Min tillage"
                    Select Case Y
                        Case 1
                            cmbA.SelectedIndex = 5
                        Case 2
                            cmbB.SelectedIndex = 5
                        Case 3
                            cmbC.SelectedIndex = 5
                    End Select
                Case "Forest"
                    Select Case Y
                        Case 1
                            cmbA.SelectedIndex = 6
                        Case 2
                            cmbB.SelectedIndex = 6
                        Case 3
                            cmbC.SelectedIndex = 6
                    End Select
            End Select
            TR55Grid.Item(13, X) = Format(ChannelArea(HNo, Y), UnitFormatB)
            TR55Grid.Item(14, X) = Format(ChannelWp(HNo, Y), UnitFormatB)
            TR55Grid.Item(15, X) = Format(ChannelSlope(HNo, Y), UnitFormatB)
            TR55Grid.Item(16, X) = Format(ChannelNv(HNo, Y), "0.000")
            TR55Grid.Item(17, X) = Format(ChannelFl(HNo, Y), UnitFormatB)
        Next X

        ' The last column stretches to fill the remaining width, and MinWidth 1 lets it shrink
        ' almost to nothing.
        TR55Grid.Columns(TR55Grid.Columns.Count - 1).MinWidth = 1
        TR55Grid.Columns(TR55Grid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

        ' Clears the selection so that no cell appears active after the rebuild.
        TR55Grid.Select(-1, -1, False)
    End Sub

    ''' <summary>
    ''' Computes travel times for each segment from the HNo arrays. It writes per-segment values to
    ''' rows 6, 11, 18 and 20, writes column sums to column 3, and stores their total in Tc(HNo).
    ''' </summary>
    Sub ComputeTc()

        Dim SheetTc, ShallowTc, ChannelTc As Single

        SheetTc = 0
        ShallowTc = 0
        ChannelTc = 0

        For X = 1 To 3

            'sheet flow
            If SheetPrecip(HNo, X) > 0.0# And SheetSlope(HNo, X) > 0.0# Then
                SheetTT = ((0.007 * ((SheetNv(HNo, X) * SheetFl(HNo, X)) ^ 0.8)))
                SheetTT = SheetTT / ((SheetPrecip(HNo, X) ^ 0.5) * ((SheetSlope(HNo, X) / 100) ^ 0.4))
                SheetTT *= 60
            Else
                SheetTT = 0.0
            End If
            TR55Grid.Item(6, X - 1) = Format(SheetTT, "0.00")
            SheetTc += SheetTT

            'shallow flow
            Dim ShallowV As Single = 0.0
            ' SlopeFactor is the square root of the slope as a fraction. Example: 4% gives 0.2,
            ' and Unpaved then gives velocity 16.135 × 0.2 = 3.227.
            Dim SlopeFactor As Single = (ShallowSlope(HNo, X) / 100) ^ 0.5
            ' An unrecognised surface string leaves the velocity at 0, which makes the shallow
            ' time 0.
            Select Case ShallowSurface(HNo, X)
                Case "Paved"
                    ShallowV = 20.328 * SlopeFactor
                Case "Unpaved"
                    ShallowV = 16.135 * SlopeFactor
                Case "Nearly bare"
                    ShallowV = 9.965 * SlopeFactor
                Case "Cultivated"
                    ShallowV = 8.762 * SlopeFactor
                Case "Prairie"
                    ShallowV = 6.962 * SlopeFactor
                Case "Min tillage"
                    ShallowV = 5.032 * SlopeFactor
                Case "Forest"
                    ShallowV = 2.516 * SlopeFactor
            End Select
            If ShallowV > 0.0# Then
                ' Dividing by 60 × velocity turns length over per-second velocity into minutes.
                ' Example: 500 / (60 × 3.227) ≈ 2.58 min.
                ShallowTT = ShallowFl(HNo, X) / (60.0# * ShallowV)
            Else
                ShallowTT = 0.0
            End If
            TR55Grid.Item(11, X - 1) = Format(ShallowTT, "0.00")
            ShallowTc += ShallowTT

            'channel flow
            Dim R As Single
            ' The hydraulic radius is area divided by wetted perimeter. A zero perimeter forces R
            ' to 0 and avoids division by zero.
            If ChannelWp(HNo, X) > 0.0# Then
                R = ChannelArea(HNo, X) / ChannelWp(HNo, X)
            Else
                R = 0
            End If

            Dim ChannelVelocity As Single

            If R > 0 And ChannelNv(HNo, X) > 0.0# Then
                ' Manning-type velocity is ManEq·R^0.67·S^0.5 / n. Example: R = 1 and slope 1%
                ' give ManEq × 0.1 / n.
                ChannelVelocity = ManEq * (R ^ 0.67) * ((ChannelSlope(HNo, X) / 100.0#) ^ 0.5)
                ChannelVelocity /= ChannelNv(HNo, X)
            Else
                ChannelVelocity = 0.0
            End If
            If ChannelVelocity > 0.0# Then
                ChannelTT = ChannelFl(HNo, X) / (60.0# * ChannelVelocity)
            Else
                ChannelTT = 0.0
            End If
            TR55Grid.Item(18, X - 1) = Format(ChannelTT, "0.00")
            ChannelTc += ChannelTT

            ' The segment total in row 20 is computed from the values just set for this segment.
            TR55Grid.Item(20, X - 1) = Format(SheetTT + ShallowTT + ChannelTT, "0.00")

        Next X

        Tc(HNo) = ChannelTc + SheetTc + ShallowTc
        ' Negative totals are clamped to zero.
        If Tc(HNo) < 0.0 Then Tc(HNo) = 0.0

        TR55Grid.Item(6, 3) = Format(SheetTc, "0.00")
        TR55Grid.Item(11, 3) = Format(ShallowTc, "0.00")
        TR55Grid.Item(18, 3) = Format(ChannelTc, "0.00")
        ' When MyOrigin is "Rat", the grand total is shown rounded to whole minutes. In all other
        ' cases it is shown to two decimals.
        If MyOrigin = "Rat" Then
            TR55Grid.Item(20, 3) = Format(Tc(HNo), "##0")
        Else
            TR55Grid.Item(20, 3) = Format(Tc(HNo), "0.00")
        End If

    End Sub

    ''' <summary>
    ''' Copies grid cells back into the HNo arrays, then recomputes and redraws. Val reads only a
    ''' leading number, so blank or non-numeric cells become 0.
    ''' </summary>
    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click

        For X As Integer = 0 To 2

            Y = X + 1

            SheetDescr(HNo, Y) = TR55Grid.Item(1, X)
            SheetNv(HNo, Y) = Val(TR55Grid.Item(2, X))
            ' Manning n values that are zero or negative fall back to DefaultnValue, for both
            ' sheet and channel flow.
            If SheetNv(HNo, Y) <= 0.0# Then SheetNv(HNo, Y) = DefaultnValue
            SheetFl(HNo, Y) = Val(TR55Grid.Item(3, X))
            ' Sheet lengths longer than MaxSheetDist are capped. Example: with a limit of 300, an
            ' entry of 450 is stored as 300.
            If SheetFl(HNo, Y) > MaxSheetDist Then SheetFl(HNo, Y) = MaxSheetDist
            SheetPrecip(HNo, Y) = Val(TR55Grid.Item(4, X))
            SheetSlope(HNo, Y) = Val(TR55Grid.Item(5, X))
            ShallowFl(HNo, Y) = Val(TR55Grid.Item(8, X))
            ShallowSlope(HNo, Y) = Val(TR55Grid.Item(9, X))
            ' The surface is read from the picker of the same column, and "Paved" is the default
            ' if the column index is unexpected.
            Dim Surface As String = "Paved"
            Select Case X
                Case 0
                    Surface = CStr(cmbA.SelectedItem)
                Case 1
                    Surface = CStr(cmbB.SelectedItem)
                Case 2
                    Surface = CStr(cmbC.SelectedItem)
            End Select
            ShallowSurface(HNo, Y) = Surface
            ChannelArea(HNo, Y) = Val(TR55Grid.Item(13, X))
            ChannelWp(HNo, Y) = Val(TR55Grid.Item(14, X))
            ChannelSlope(HNo, Y) = Val(TR55Grid.Item(15, X))
            ChannelNv(HNo, Y) = Val(TR55Grid.Item(16, X))
            If ChannelNv(HNo, Y) <= 0.0# Then ChannelNv(HNo, Y) = DefaultnValue
            ChannelFl(HNo, Y) = Val(TR55Grid.Item(17, X))

        Next X

        ' ComputeTc reads only the arrays, so it has to run after they are updated. SetUpTR55Grid
        ' then reformats the inputs and recreates the pickers.
        ComputeTc()

        SetUpTR55Grid()

    End Sub

    ''' <summary>
    ''' Blanks every input after confirmation and saves through OkBut_Click. Blank cells therefore
    ''' become 0, except n values, which become DefaultnValue, and surfaces, which become "Paved".
    ''' </summary>
    Private Sub ClearBut_Click(sender As Object, e As RoutedEventArgs) Handles ClearBut.Click

        Msg = "Clear this table?"
        Dim A = MessageBox.Show(Msg, "Clear Table", MessageBoxButton.OKCancel, MessageBoxImage.Question)
        If A = MessageBoxResult.Cancel Then Exit Sub

        For X As Integer = 0 To 2

            TR55Grid.Item(1, X) = ""
            TR55Grid.Item(2, X) = ""
            TR55Grid.Item(3, X) = ""
            TR55Grid.Item(4, X) = ""
            TR55Grid.Item(5, X) = ""
            TR55Grid.Item(8, X) = ""
            TR55Grid.Item(9, X) = ""
            cmbA.SelectedIndex = 0
            cmbB.SelectedIndex = 0
            cmbC.SelectedIndex = 0
            TR55Grid.Item(13, X) = ""
            TR55Grid.Item(14, X) = ""
            TR55Grid.Item(15, X) = ""
            TR55Grid.Item(16, X) = ""
            TR55Grid.Item(17, X) = ""

        Next X

        ' Saving here also stores the cleared descriptions as empty strings, and the zeroed
        ' rainfall is shown again as Precip(4, 2).
        OkBut_Click(sender, e)

    End Sub

    ''' <summary>
    ''' Keeps the cursor off the totals column and off group and computed rows by moving it to the
    ''' neighbouring input cell.
    ''' </summary>
    Private Sub TR55Grid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles TR55Grid.SelectionChanged

        Dim TopRow As Integer = TR55Grid.Selection.TopRow
        Dim TopCol As Integer = TR55Grid.Selection.Column
        ' The totals column is read-only, so a selection there is moved to segment C.
        If TopCol = 3 Then
            TopCol = 2
            TR55Grid.Select(TopRow, TopCol)
        End If

        Select Case TopRow

            ' Row 0 has nothing above it, so it moves down. Row 18 is the last channel row, so it
            ' moves up. The other rows move in the direction of travel, measured against LastRow.
            Case 0, 6, 7, 11, 12, 18    'shifts over header and computed rows

                Select Case TopRow

                    Case 0
                        TR55Grid.Select(TopRow + 1, TopCol)
                        TopRow = TopRow + 1
                    Case 18
                        TR55Grid.Select(TopRow - 1, TopCol)
                        TopRow = TopRow - 1
                    ' Example: moving from row 5 to row 6 gives 6 > 5, so the cursor lands on row
                    ' 7.
                    Case Is > LastRow
                        TR55Grid.Select(TopRow + 1, TopCol)
                        TopRow = TopRow + 1
                    Case Else
                        TR55Grid.Select(TopRow - 1, TopCol)
                        TopRow = TopRow - 1

                End Select

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Runs before the selection changes, so TopRow here is still the row being left.
    ''' </summary>
    Private Sub TR55Grid_SelectionChanging(sender As Object, e As CellRangeEventArgs) Handles TR55Grid.SelectionChanging

        LastRow = TR55Grid.Selection.TopRow

    End Sub

End Class
