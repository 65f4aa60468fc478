' Shows a settings window built from a 14-row FlexGrid: the project title, a units selector, and
' several Manning n-values and an exit loss coefficient, grouped under three section header rows
' at indices 0, 3 and 12. The Loaded handler builds the fixed row layout, and SetupInputGrid fills
' labels and current values from My.Settings and the project globals. OK reads the grid back,
' clamps out-of-range values to defaults, saves, and reloads the grid. The selection handlers keep
' the cursor off the header rows.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports C1.WPF.FlexGrid
Public Class Settings

    ''' <summary>
    ''' Unit selector placed in row 2. SetupInputGrid replaces it on every call, and OK reads its
    ''' SelectedIndex: 0 is U.S. Customary, 1 is Metric.
    ''' </summary>
    Dim cmbU As New ComboBox
    ''' <summary>
    ''' Top row of the selection just before a change. SelectionChanging sets it, and
    ''' SelectionChanged compares against it to tell whether the cursor moved down or up.
    ''' </summary>
    Dim LastRow As Integer

    Public Sub New()
        InitializeComponent()
        'Ensure Window Fits on screen
        Dim h As Double = SystemParameters.WorkArea.Height
        Dim w As Double = SystemParameters.WorkArea.Width
        Me.WindowState = Windows.WindowState.Normal
        ' Centres the window horizontally and places it 30% down the work area; for example, a
        ' work area 1000 high and a window 600 high give Top = 120.
        Me.Left = (w - Me.Width) * 0.5
        Me.Top = (h - Me.Height) * 0.3
        ' A window larger than the work area gives a negative offset, so positioning falls back to
        ' CenterScreen instead.
        If Top < 0 Or Left < 0 Then Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
    End Sub

    Private Sub Settings_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Rebuilds the grid from scratch with one column and 14 rows; every other method addresses
        ' cells by these fixed row indices, so inserting a row means renumbering them all.
        SettingsGrid.ItemsSource = Nothing
        SettingsGrid.RowHeaders.Rows.Clear()
        SettingsGrid.ColumnHeaders.Columns.Clear()
        SettingsGrid.Rows.Clear()
        SettingsGrid.Columns.Clear()
        SettingsGrid.Columns.Add(New Column)
        SettingsGrid.Rows.Add(New GroupRow)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New GroupRow)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New GroupRow)
        SettingsGrid.Rows.Add(New Row)
        For Each gr As GroupRow In SettingsGrid.Rows.OfType(Of GroupRow)()
            Select Case gr.Index
                Case 0
                    gr.IsCollapsed = False
                Case 3
                    gr.IsCollapsed = False
                ' The Channels section is collapsed because its only row is a read-only notice.
                Case 12
                    gr.IsCollapsed = True
            End Select
        Next gr

        SetupInputGrid()
    End Sub

    ''' <summary>
    ''' Writes the labels and reloads every value from My.Settings and the globals. It is called on
    ''' load, after OK and after a reset, so the grid always shows the stored (already clamped)
    ''' values. A new combo box is created each time.
    ''' </summary>
    Public Sub SetupInputGrid()
        'set up constants and variables
        Dim go = True
        Dim G = SettingsGrid.RowHeaders

        G.Columns(0).Width = New GridLength(175)
        DirectCast(G.Columns(0), RowCol).HorizontalAlignment = HorizontalAlignment.Right
        SettingsGrid(0, 0) = "This Project Only"
        SettingsGrid(3, 0) = "Culverts"
        SettingsGrid(12, 0) = "Channels"
        SettingsGrid.Columns(0).Width = New GridLength(80)
        DirectCast(SettingsGrid.Columns(0), RowCol).HorizontalAlignment = HorizontalAlignment.Center
        SettingsGrid.Marquee.StrokeThickness = 1
        With SettingsGrid
            ' A zero height hides the column header row, so the "Input" caption is never visible.
            .ColumnHeaders.Rows(0).Height = "0"
            DirectCast(.ColumnHeaders.Rows(0), RowCol).HorizontalAlignment = HorizontalAlignment.Center
            DirectCast(.Columns(0), RowCol).HorizontalAlignment = HorizontalAlignment.Center

            .ColumnHeaders(0, 0) = "Input"
            .RowHeaders(1, 0) = "Title"
            .Rows(2).Height = 26
            .RowHeaders(2, 0) = "Units"


            .RowHeaders(4, 0) = "n-value Concrete"
            .RowHeaders(5, 0) = "n-value Corrugated Steel"
            .RowHeaders(6, 0) = "n-value Corrugated Aluminum"
            .RowHeaders(7, 0) = "n-value PVC"
            .RowHeaders(8, 0) = "n-value HDPE Pipe"
            .RowHeaders(9, 0) = "n-value Corrugated Poly"
            .RowHeaders(10, 0) = "n-value Embedment, Bottom"
            .RowHeaders(11, 0) = "Exit Loss Coefficient"
            .RowHeaders(13, 0) = "No Settings Required"
        End With

        DirectCast(SettingsGrid.Rows(0), RowCol).IsReadOnly = True
        DirectCast(SettingsGrid.Rows(3), RowCol).IsReadOnly = True

        ' The exit loss row is hidden but still filled below, and OK still reads it back and saves
        ' it.
        DirectCast(SettingsGrid.Rows(11), RowCol).Visible = False
        DirectCast(SettingsGrid.Rows(12), RowCol).IsReadOnly = True
        SettingsGrid.GridLinesVisibility = GridLinesVisibility.Vertical + GridLinesVisibility.Horizontal

        'Assign values to grid
        SettingsGrid(1, 0) = ProjTitle

        'ComboBox
        cmbU = New ComboBox
        ' Negative side margins stretch the combo box across the full cell width.
        cmbU.Margin = New Thickness(-4, 1, -4, 1)
        cmbU.Items.Add("U.S. Customary")
        cmbU.Items.Add("Metric")
        SettingsGrid(2, 0) = cmbU

        ' GoMetric True selects index 1 (Metric); OK maps the index back the same way.
        If GoMetric = go Then
            cmbU.SelectedIndex = 1
        Else
            cmbU.SelectedIndex = 0
        End If
        'set unit values
        SettingsGrid(4, 0) = Format(My.Settings.nvConc, "0.000")
        SettingsGrid(5, 0) = Format(My.Settings.nvCorSteel, "0.000")
        SettingsGrid(6, 0) = Format(My.Settings.nvCorAlum, "0.000")
        SettingsGrid(7, 0) = Format(My.Settings.nvPVC, "0.000")
        SettingsGrid(8, 0) = Format(My.Settings.nvHDPE, "0.000")
        SettingsGrid(9, 0) = Format(My.Settings.nvCorPoly, "0.000")
        SettingsGrid(10, 0) = Format(My.Settings.nvOpenBottom, "0.000")
        SettingsGrid(11, 0) = Format(My.Settings.ExitLossCoeff, "0.0")
        DirectCast(SettingsGrid.Rows(13), RowCol).IsReadOnly = True

        'CellFactory for ComboBox
        SettingsGrid.CellFactory = New MyCellFactory
        With SettingsGrid
            ' The last column takes all remaining width.
            .Columns(.Columns.Count - 1).MinWidth = 1
            .Columns(.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        End With
        'unselect
        SettingsGrid.Select(-1, -1, False)
    End Sub

    Private Sub CloseBut_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles CloseBut.Click
        Close()
    End Sub

    Private Sub OkBut_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles OkBut.Click
        ProjTitle = SettingsGrid(1, 0)
        ' A warning appears only when the chosen units differ from the current GoMetric. Cancel
        ' reverts the combo box, so the next Select Case keeps the current units.
        Select Case cmbU.SelectedIndex
            Case 0
                If GoMetric Then
                    Msg = "Changing system units will automatically start a new project."
                    Dim msgB As Object = MessageBox.Show(Msg, "Change System Units", MessageBoxButton.OKCancel, MessageBoxImage.Warning)
                    If msgB = MessageBoxResult.Cancel Then
                        cmbU.SelectedIndex = 1
                    End If
                End If
            Case 1
                If Not GoMetric Then
                    Msg = "Changing system units will automatically start a new project."
                    Dim msgb As Object = MessageBox.Show(Msg, "Change System Units", MessageBoxButton.OKCancel, MessageBoxImage.Warning)
                    If msgb = MessageBoxResult.Cancel Then
                        cmbU.SelectedIndex = 0
                    End If
                End If
        End Select
        'set properties
        Select Case cmbU.SelectedIndex
            Case 0
                GoMetric = False
            Case Else
                GoMetric = True
        End Select
        ' The units choice is stored before InitializeUnits runs.
        My.Settings.GoMetric = GoMetric
        InitializeUnits()
        'save values
        'read values from grid to variables
        My.Settings.nvConc = UserDefQs.ParseFlow(SettingsGrid(4, 0))
        If My.Settings.nvConc <= 0 Or My.Settings.nvConc > 0.05 Then My.Settings.nvConc = 0.012
        My.Settings.nvCorSteel = UserDefQs.ParseFlow(SettingsGrid(5, 0))
        If My.Settings.nvCorSteel <= 0 Or My.Settings.nvCorSteel > 0.05 Then My.Settings.nvCorSteel = 0.024
        My.Settings.nvCorAlum = UserDefQs.ParseFlow(SettingsGrid(6, 0))
        If My.Settings.nvCorAlum <= 0 Or My.Settings.nvCorAlum > 0.05 Then My.Settings.nvCorAlum = 0.031
        My.Settings.nvPVC = UserDefQs.ParseFlow(SettingsGrid(7, 0))
        If My.Settings.nvPVC <= 0 Or My.Settings.nvPVC > 0.05 Then My.Settings.nvPVC = 0.011
        My.Settings.nvHDPE = UserDefQs.ParseFlow(SettingsGrid(8, 0))
        If My.Settings.nvHDPE <= 0 Or My.Settings.nvHDPE > 0.05 Then My.Settings.nvHDPE = 0.012
        My.Settings.nvCorPoly = UserDefQs.ParseFlow(SettingsGrid(9, 0))
        If My.Settings.nvCorPoly <= 0 Or My.Settings.nvCorPoly > 0.05 Then My.Settings.nvCorPoly = 0.024
        My.Settings.nvOpenBottom = UserDefQs.ParseFlow(SettingsGrid(10, 0))
        ' Open-bottom embedment has a wider accepted range, anything above 0 and below 1;
        ' otherwise it becomes 0.035.
        If My.Settings.nvOpenBottom <= 0 Or My.Settings.nvOpenBottom >= 1 Then My.Settings.nvOpenBottom = 0.035
        My.Settings.ExitLossCoeff = UserDefQs.ParseFlow(SettingsGrid(11, 0))
        ' The exit loss coefficient accepts 0 through 1 inclusive; any other value becomes 1.
        If My.Settings.ExitLossCoeff < 0 Or My.Settings.ExitLossCoeff > 1 Then My.Settings.ExitLossCoeff = 1
        ExLossC = My.Settings.ExitLossCoeff
        My.Settings.Save()
        ' Reloads the grid so any clamped values replace what the user typed.
        SetupInputGrid()
    End Sub

    Private Sub DefaultsBut_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles DefaultsBut.Click
        Msg = "Reset this table to factory values?"
        Dim but As Object = MessageBox.Show(Msg, "Reset Settings", MessageBoxButton.YesNo, MessageBoxImage.Question)
        ' Answering No leaves both the settings and the grid unchanged.
        If but = vbNo Then Exit Sub
        My.Settings.nvConc = 0.012
        My.Settings.nvCorSteel = 0.024
        My.Settings.nvCorAlum = 0.031
        My.Settings.nvPVC = 0.011
        My.Settings.nvHDPE = 0.012
        My.Settings.nvCorPoly = 0.024
        My.Settings.nvOpenBottom = 0.035
        ' The factory exit loss here is 0, while OK falls back to 1 for out-of-range input. These
        ' assignments are not saved here; a later OK reads the reloaded grid values and saves
        ' them.
        My.Settings.ExitLossCoeff = 0
        SetupInputGrid()
    End Sub

    ''' <summary>
    ''' Moves the cursor off a header row. Row 0 goes to row 1. Arriving from above steps down, so
    ''' moving from 11 to 12 selects 13. Arriving from below steps up. Each Select re-enters this
    ''' handler on a data row, where nothing further happens.
    ''' </summary>
    Private Sub SettingsGrid_SelectionChanged(sender As System.Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles SettingsGrid.SelectionChanged
        Dim i = SettingsGrid.Selection.TopRow
        If i = 0 Or i = 3 Or i = 12 Then
            Select Case i
                Case 0
                    SettingsGrid.Select(i + 1, 0)
                    i += 1
                Case Is > LastRow
                    SettingsGrid.Select(i + 1, 0)
                Case Else
                    ' Steps up two rows when the row above is hidden; for example, moving up from
                    ' 13 to 12 finds row 11 hidden and selects 10.
                    SettingsGrid.Select(i - If(SettingsGrid.Rows(i - 1).Visible, 1, 2), 0)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Runs before the selection moves, so LastRow holds the previous row when SelectionChanged
    ''' checks it.
    ''' </summary>
    Private Sub SettingsGrid_SelectionChanging(sender As System.Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles SettingsGrid.SelectionChanging
        LastRow = SettingsGrid.Selection.TopRow
    End Sub

End Class
