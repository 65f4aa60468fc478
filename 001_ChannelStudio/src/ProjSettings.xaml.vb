' A project settings window shows a one-column FlexGrid of editable values: the project title, the
' unit system chosen in a combo box, three flow profile IDs, culvert n-values, and channel
' contraction and expansion coefficients and ratios. On load the grid is rebuilt with fixed row
' positions, with group header rows at 0, 6 and 15, and SetupInputGrid fills it from shared
' project variables and My.Settings. OK reads the cells back by the same row indexes, resets
' out-of-range numbers to default values, saves the settings, updates shared values and refills
' the grid. Defaults writes the default values directly. The selection handlers keep the cursor
' off header rows by comparing against the row recorded just before each change. These row indexes
' are repeated across load, fill, apply and selection code, so adding or moving a row means
' updating every one of them.
Option Strict Off
Option Explicit On
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink

Partial Public Class ProjSettings
    ''' <summary>
    ''' Declared WithEvents so the DropDownClosed handler stays attached even when SetupInputGrid
    ''' assigns a new ComboBox on each call.
    ''' </summary>
    Private WithEvents cmbU As New ComboBox
    ''' <summary>
    ''' Top row of the selection before the current change, written by SelectionChanging and read by
    ''' SelectionChanged to tell whether the user moved down or up.
    ''' </summary>
    Dim LastRow As Integer
    Public Sub New()
        InitializeComponent()
        ' Centres the window horizontally and places it 30% of the free height from the top; for a
        ' 1000-high work area and a 400-high window, Top = 180. A window larger than the work area
        ' gives a negative offset, so it falls back to CenterScreen.
        Dim screenheight As Double = SystemParameters.WorkArea.Height
        Dim screenwidth As Double = SystemParameters.WorkArea.Width
        WindowState = WindowState.Normal
        Left = (screenwidth - Width) * 0.5
        Top = (screenheight - Height) * 0.3
        If Top < 0 Or Left < 0 Then
            WindowStartupLocation = WindowStartupLocation.CenterScreen
        End If
    End Sub
    Private Sub ProjSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Clears everything first so that loading the window again does not stack rows or columns
        ' on top of an earlier layout.
        SettingsGrid.ItemsSource = Nothing
        SettingsGrid.RowHeaders.Rows.Clear()
        SettingsGrid.ColumnHeaders.Columns.Clear()
        SettingsGrid.Rows.Clear()
        SettingsGrid.Columns.Clear()

        SettingsGrid.Columns.Add(New Column)

        ' Row order fixes every index used elsewhere: group rows land at 0, 6 and 15, and data
        ' rows sit at 1–5, 7–14 and 16–19.
        SettingsGrid.Rows.Add(New GroupRow) 'this project Only
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'title
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'units
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'prof 1 name
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'prof 2 name
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'prof 3 name
        SettingsGrid.Rows.Add(New GroupRow) 'culverts
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'n-value conc
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'CSP
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'CAP
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'PVC
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'HDPE
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'Pol pipe
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'open bottom arch
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'optional blank row
        SettingsGrid.Rows.Add(New GroupRow) 'channels
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'contr coeff
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'exp coeff
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'contr ratio
        SettingsGrid.Rows.Add(New C1.WPF.FlexGrid.Row) 'exp ratio
        ' Forces all three groups open so every input row is visible on load.
        For Each gr As GroupRow In SettingsGrid.Rows.OfType(Of GroupRow)()
            Select Case gr.Index
                Case 0 : gr.IsCollapsed = False
                Case 6 : gr.IsCollapsed = False
                Case 15 : gr.IsCollapsed = False
            End Select
        Next
        SetupInputGrid()
    End Sub
    ''' <summary>
    ''' Writes headers and cell values from the current shared variables and My.Settings into the
    ''' existing rows; it does not create rows, so it runs after Loaded has built them and again
    ''' after OK or Defaults to show the stored values.
    ''' </summary>
    Sub SetupInputGrid()
        ' Used as a Select Case target, so a True GoMetric picks index 1 ("Metric") and anything
        ' else picks "U.S. Customary".
        Dim MetricValue As Boolean = True
        With Me.SettingsGrid.RowHeaders
            .Columns(0).Width = New System.Windows.GridLength(175)
            .Columns(0).HorizontalAlignment = System.Windows.HorizontalAlignment.Right
        End With
        SettingsGrid(0, 0) = "This Project Only"
        SettingsGrid(6, 0) = "Culverts"
        SettingsGrid(15, 0) = "Channels"

        Me.SettingsGrid.Columns(0).Width = New System.Windows.GridLength(80)
        Me.SettingsGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center

        Me.SettingsGrid.Marquee.StrokeThickness = 1
        With Me.SettingsGrid
            With .ColumnHeaders
                ' A zero-height header row hides the "Input" caption set below.
                .Rows(0).Height = "0"
                .Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            End With
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Input"
            .RowHeaders(1, 0) = "Title"
            .Rows(2).Height = 26
            .RowHeaders(2, 0) = "Units"
            .RowHeaders(3, 0) = "Flow Profile 1 ID"
            .RowHeaders(4, 0) = "Flow Profile 2 ID"
            .RowHeaders(5, 0) = "Flow Profile 3 ID"
            .RowHeaders(7, 0) = "n-value Concrete"
            .RowHeaders(8, 0) = "n-value Corrugated Steel"
            .RowHeaders(9, 0) = "n-value Corrugated Aluminum"
            .RowHeaders(10, 0) = "n-value PVC"
            .RowHeaders(11, 0) = "n-value HDPE Pipe"
            .RowHeaders(12, 0) = "n-value Corrugated Poly"
            .RowHeaders(13, 0) = "n-value Open Arch Bottom"
            .RowHeaders(14, 0) = "Exit Loss Coefficient"
            .RowHeaders(16, 0) = "Contraction Coefficient"
            .RowHeaders(17, 0) = "Expansion Coefficient"
            .RowHeaders(18, 0) = "Contraction Ratio"
            .RowHeaders(19, 0) = "Expansion Ratio"
        End With
        ' Header rows are read-only, and row 14 is hidden, which the selection handler must step
        ' over when moving up from row 15.
        Me.SettingsGrid.Rows(0).IsReadOnly = True
        Me.SettingsGrid.Rows(6).IsReadOnly = True
        Me.SettingsGrid.Rows(14).Visible = False
        Me.SettingsGrid.Rows(15).IsReadOnly = True
        Me.SettingsGrid.GridLinesVisibility = C1.WPF.FlexGrid.GridLinesVisibility.All
        SettingsGrid.Item(1, 0) = ProjTitle
        ' A fresh combo is built on every refresh and placed directly in the Units cell, replacing
        ' the earlier one.
        cmbU = New ComboBox
        cmbU.Margin = New Thickness(-4, 1, -4, 1)
        cmbU.Items.Add("U.S. Customary")
        cmbU.Items.Add("Metric")
        SettingsGrid(2, 0) = cmbU
        Select Case GoMetric
            Case MetricValue : cmbU.SelectedIndex = 1
            Case Else : cmbU.SelectedIndex = 0
        End Select

        SettingsGrid.Item(3, 0) = ProfName(1)
        SettingsGrid.Item(4, 0) = ProfName(2)
        SettingsGrid.Item(5, 0) = ProfName(3)
        ' n-values are shown with three decimals and coefficients and ratios with one, so digits
        ' beyond those places are not displayed.
        SettingsGrid.Item(7, 0) = Format(My.Settings.nvConc, "0.000")
        SettingsGrid.Item(8, 0) = Format(My.Settings.nvCorSteel, "0.000")
        SettingsGrid.Item(9, 0) = Format(My.Settings.nvCorAlum, "0.000")
        SettingsGrid.Item(10, 0) = Format(My.Settings.nvPVC, "0.000")
        SettingsGrid.Item(11, 0) = Format(My.Settings.nvHDPE, "0.000")
        SettingsGrid.Item(12, 0) = Format(My.Settings.nvCorPoly, "0.000")
        SettingsGrid.Item(13, 0) = Format(My.Settings.nvOpenBottom, "0.000")
        SettingsGrid.Item(14, 0) = "Optional Row"
        SettingsGrid.Item(16, 0) = Format(My.Settings.ContrCoeff, "0.0")
        SettingsGrid.Item(17, 0) = Format(My.Settings.ExpCoeff, "0.0")
        SettingsGrid.Item(18, 0) = Format(My.Settings.ContrRatioCR, "0.0")
        SettingsGrid.Item(19, 0) = Format(My.Settings.ExpRatioER, "0.0")
        Me.SettingsGrid.CellFactory = New MyCellFactory
        ' Star sizing lets the single value column stretch to fill the remaining width.
        Me.SettingsGrid.Columns(SettingsGrid.Columns.Count - 1).MinWidth = 1
        Me.SettingsGrid.Columns(SettingsGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        ' Clears the selection so that no cell looks focused when the grid is first shown or
        ' refreshed.
        SettingsGrid.Select(-1, -1, False)
    End Sub
    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click
        Me.Close()
    End Sub

    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        'cross-check all entries as appropriate and save them in the ini and settings
        'fill the defaults if left blank or bad set
        ProjTitle = SettingsGrid.Item(1, 0)
        ' Index 0 means U.S. Customary; any other index, including no selection, sets metric.
        Select Case cmbU.SelectedIndex
            Case 0
                GoMetric = False
            Case Else
                GoMetric = True
        End Select
        My.Settings.SettingGoMetric = GoMetric
        ' Runs after GoMetric is updated so that it sees the newly chosen system.
        InitializeUnits()
        ProfName(1) = SettingsGrid.Item(3, 0)
        ProfName(2) = SettingsGrid.Item(4, 0)
        ProfName(3) = SettingsGrid.Item(5, 0)
        ' Each value is parsed and then range-checked. The n-values must be above 0 and at most
        ' 0.05, so an entry of 0.06 becomes 0.012 for concrete. The open-bottom value may go up to
        ' just under 1.
        My.Settings.nvConc = DefineChannel.ParseCell(SettingsGrid.Item(7, 0))
        If My.Settings.nvConc <= 0 Or My.Settings.nvConc > 0.05 Then My.Settings.nvConc = 0.012 'reset to default
        My.Settings.nvCorSteel = DefineChannel.ParseCell(SettingsGrid.Item(8, 0))
        If My.Settings.nvCorSteel <= 0 Or My.Settings.nvCorSteel > 0.05 Then My.Settings.nvCorSteel = 0.024 'reset to default
        My.Settings.nvCorAlum = DefineChannel.ParseCell(SettingsGrid.Item(9, 0))
        If My.Settings.nvCorAlum <= 0 Or My.Settings.nvCorAlum > 0.05 Then My.Settings.nvCorAlum = 0.031 'reset to default
        My.Settings.nvPVC = DefineChannel.ParseCell(SettingsGrid.Item(10, 0))
        If My.Settings.nvPVC <= 0 Or My.Settings.nvPVC > 0.05 Then My.Settings.nvPVC = 0.011 'reset to default
        My.Settings.nvHDPE = DefineChannel.ParseCell(SettingsGrid.Item(11, 0))
        If My.Settings.nvHDPE <= 0 Or My.Settings.nvHDPE > 0.05 Then My.Settings.nvHDPE = 0.012 'reset to default
        My.Settings.nvCorPoly = DefineChannel.ParseCell(SettingsGrid.Item(12, 0))
        If My.Settings.nvCorPoly <= 0 Or My.Settings.nvCorPoly > 0.05 Then My.Settings.nvCorPoly = 0.024 'reset to default
        My.Settings.nvOpenBottom = DefineChannel.ParseCell(SettingsGrid.Item(13, 0))
        If My.Settings.nvOpenBottom <= 0 Or My.Settings.nvOpenBottom >= 1 Then My.Settings.nvOpenBottom = 0.035 'reset to default
        My.Settings.ContrCoeff = DefineChannel.ParseCell(SettingsGrid.Item(16, 0))
        ' Coefficients accept 0 up to but not including 1; for example, 1.2 resets contraction to
        ' 0.1.
        If My.Settings.ContrCoeff < 0 Or My.Settings.ContrCoeff >= 1 Then My.Settings.ContrCoeff = 0.1 'reset to default
        ' Copies go into the shared variables that other code reads, so the new values apply
        ' without reloading settings.
        DefCContr = My.Settings.ContrCoeff
        My.Settings.ExpCoeff = DefineChannel.ParseCell(SettingsGrid.Item(17, 0))
        If My.Settings.ExpCoeff < 0 Or My.Settings.ExpCoeff >= 1 Then My.Settings.ExpCoeff = 0.3 'reset to default
        DefCExp = My.Settings.ExpCoeff
        My.Settings.ContrRatioCR = DefineChannel.ParseCell(SettingsGrid.Item(18, 0))
        ' The ratios only need to be positive: 0 or a negative entry becomes 1 for contraction and
        ' 2 for expansion.
        If My.Settings.ContrRatioCR <= 0 Then My.Settings.ContrRatioCR = 1 'reset to default
        CR = My.Settings.ContrRatioCR
        My.Settings.ExpRatioER = DefineChannel.ParseCell(SettingsGrid.Item(19, 0))
        If My.Settings.ExpRatioER <= 0 Then My.Settings.ExpRatioER = 2 'reset to default
        ER = My.Settings.ExpRatioER
        My.Settings.Save()
        ' Refreshing after saving shows the stored values, so any reset entry appears in the grid
        ' with its default.
        SetupInputGrid()
        Msg = "Settings Applied. Thank you."
        MessageBox.Show(Msg, "Apply Settings", MessageBoxButton.OK)
    End Sub

    Private Sub DefaultsBut_Click(sender As Object, e As RoutedEventArgs) Handles DefaultsBut.Click

        Msg = "Reset this table to factory values?"
        Dim result = MessageBox.Show(Msg, "Reset Settings", MessageBoxButton.YesNo, MessageBoxImage.Question)
        ' 7 is MessageBoxResult.No, which leaves everything unchanged.
        If result = 7 Then Exit Sub 'No selected
        ' Asks for a second confirmation only when the defaults would switch from metric back to
        ' U.S. units while reaches exist; Cancel exits before any value is touched.
        If GoMetric AndAlso TotRch > 0 Then
            Msg = "Changing system units will automatically start a new project."
            If MessageBox.Show(Msg, "Change System Units", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation) = MessageBoxResult.Cancel Then Exit Sub
        End If
        ' The defaults include U.S. Customary units, and InitializeUnits is called again for that
        ' system.
        GoMetric = False
        My.Settings.SettingGoMetric = GoMetric
        InitializeUnits()
        My.Settings.nvConc = 0.012
        My.Settings.nvCorSteel = 0.024
        My.Settings.nvCorAlum = 0.031
        My.Settings.nvPVC = 0.011
        My.Settings.nvHDPE = 0.012
        My.Settings.nvCorPoly = 0.024
        My.Settings.nvOpenBottom = 0.035
        My.Settings.ContrCoeff = 0.1
        My.Settings.ExpCoeff = 0.3
        My.Settings.ContrRatioCR = 1
        My.Settings.ExpRatioER = 2
        DefCContr = My.Settings.ContrCoeff
        DefCExp = My.Settings.ExpCoeff
        CR = My.Settings.ContrRatioCR
        ER = My.Settings.ExpRatioER
        SetupInputGrid()
    End Sub

    ''' <summary>
    ''' Moves the selection off a header row. Row 0 goes to row 1. When the new row is below the
    ''' previous one, the move continues down, so 5 to 6 lands on 7. When moving up, it goes to the
    ''' row above, or two rows up if that row is hidden, so 16 to 15 skips hidden row 14 and lands
    ''' on 13.
    ''' </summary>
    Private Sub SettingsGrid_SelectionChanged(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles SettingsGrid.SelectionChanged
        Dim rchrow As Integer = SettingsGrid.Selection.TopRow
        Select Case rchrow
            Case 0, 6, 15 'avoid titles
                Select Case rchrow
                    Case 0
                        SettingsGrid.Select(rchrow + 1, 0)
                        rchrow += 1
                    Case Is > LastRow : SettingsGrid.Select(rchrow + 1, 0)
                    Case Else : SettingsGrid.Select(rchrow - If(SettingsGrid.Rows(rchrow - 1).Visible, 1, 2), 0)
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Runs before the selection changes, so TopRow here is still the old row that SelectionChanged
    ''' compares against.
    ''' </summary>
    Private Sub SettingsGrid_SelectionChanging(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles SettingsGrid.SelectionChanging
        LastRow = SettingsGrid.Selection.TopRow
    End Sub
    ''' <summary>
    ''' A unit change only needs confirming while reaches exist and the choice differs from the
    ''' current GoMetric. Cancel puts the combo back to the current system, and GoMetric itself only
    ''' changes when OK is pressed.
    ''' </summary>
    Private Sub cmbU_DropDownClosed(sender As Object, e As EventArgs) Handles cmbU.DropDownClosed
        'not allowing change if a project is active (Need to start a new project)
        If TotRch > 0 Then
            Select Case cmbU.SelectedIndex
                Case 0
                    If GoMetric = True Then
                        Msg = "Changing system units will automatically start a new project."
                        Dim result = MessageBox.Show(Msg, "Change System Units", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation)
                        If result = MessageBoxResult.Cancel Then cmbU.SelectedIndex = 1 : Exit Sub
                    End If
                Case 1
                    If Not GoMetric Then
                        Msg = "Changing system units will automatically start a new project."
                        Dim result = MessageBox.Show(Msg, "Change System Units", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation)
                        If result = MessageBoxResult.Cancel Then cmbU.SelectedIndex = 0 : Exit Sub
                    End If
            End Select
        End If
    End Sub

End Class
