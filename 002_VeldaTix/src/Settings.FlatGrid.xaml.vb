' Shows and edits application settings in a one-column FlexGrid with three collapsible groups:
' project values in rows 1-4, user defaults in rows 6-9 and autosave switches in rows 11-13. Rows
' 0, 5 and 10 are the group headers. SetupInputGrid copies the shared global variables into the
' cells and into newly created combo boxes. OK reads them back into those globals, clamps
' out-of-range numbers, persists the defaults through My.Settings and redraws. The selection
' handlers keep the cursor off the header rows.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports Wks = System.Windows

Class Settings
    ''' <summary>
    ''' SetupInputGrid replaces these combos with new instances on every call, so OkBut_Click reads
    ''' whichever combos currently sit in the grid.
    ''' </summary>
    Dim cmbTI As New ComboBox
    Dim cmbDTI As New ComboBox
    Dim cmbU As New ComboBox
    Dim cmbVol As New ComboBox
    ''' <summary>
    ''' Top row of the selection before a change, recorded in SettingsGrid_SelectionChanging and
    ''' used by SettingsGrid_SelectionChanged to tell up from down.
    ''' </summary>
    Dim LastRow As Integer

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim DH, DW As Double
        ' Centres the window horizontally and places it 30% of the spare height down; a 1040-high
        ' work area and a 600-high window give Top = 132.
        DH = Wks.SystemParameters.WorkArea.Height
        DW = Wks.SystemParameters.WorkArea.Width
        Me.WindowState = Wks.WindowState.Normal
        Me.Left = (DW - Me.Width) / 2
        Me.Top = (DH - Me.Height) * 0.3
        ' A window larger than the work area gives a negative offset, so placement falls back to
        ' CenterScreen.
        If Me.Top < 0 Or Me.Left < 0 Then Me.WindowStartupLocation = Wks.WindowStartupLocation.CenterScreen
    End Sub

    Private Sub Settings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        SettingsGrid.ItemsSource = Nothing
        SettingsGrid.RowHeaders.Rows.Clear()
        SettingsGrid.ColumnHeaders.Columns.Clear()
        SettingsGrid.Rows.Clear()
        SettingsGrid.Columns.Clear()

        ' setup the settings grid
        SettingsGrid.Columns.Add(New Column)
        ' Every cell index used below assumes exactly this row order.
        SettingsGrid.Rows.Add(New GroupRow)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New GroupRow)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New GroupRow)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)
        SettingsGrid.Rows.Add(New Row)

        ' collapse the groups that aren't to be initially shown
        For Each g As GroupRow In SettingsGrid.Rows.OfType(Of GroupRow)()
            ' Indexes match the GroupRow positions added above; only the autosave group starts
            ' collapsed.
            Select Case g.Index
                Case 0, 5
                    g.IsCollapsed = False
                Case 10
                    g.IsCollapsed = True
            End Select
        Next
        SetupInputGrid()
    End Sub
    ''' <summary>
    ''' Overwrites every value cell from the globals, so edits not applied by OK are discarded; runs
    ''' on load, after OK and after a factory reset.
    ''' </summary>
    Sub SetupInputGrid()
        Dim g As GridPanel = SettingsGrid.RowHeaders

        g.Columns(0).Width = New GridLength(175)
        g.Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        SettingsGrid(0, 0) = "This Project Only"
        SettingsGrid(5, 0) = "User Defaults"
        SettingsGrid(10, 0) = "Autosave Files"
        SettingsGrid.Columns(0).Width = New GridLength(80)
        SettingsGrid.Columns(0).HorizontalAlignment = HorizontalAlignment.Center

        With SettingsGrid
            ' A zero-height header row hides the column header, so the "Input" caption never
            ' shows.
            .ColumnHeaders.Rows(0).Height = "0"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "Input"
            .RowHeaders.Item(1, 0) = "Title"
            .Rows(2).Height = 26
            .RowHeaders.Item(2, 0) = "Units"
            .RowHeaders.Item(3, 0) = "Time Interval (min)"
            .RowHeaders.Item(4, 0) = "SCS Shape Factor"
            .RowHeaders.Item(6, 0) = "Time Interval (min)"
            .RowHeaders.Item(7, 0) = "n-value"
            .RowHeaders.Item(8, 0) = "Orifice Coefficient"
            .RowHeaders.Item(9, 0) = "Weir Coefficient"
            .RowHeaders.Item(11, 0) = "I-D-F Curves"
            .RowHeaders.Item(12, 0) = "Rainfall Precipitation"
            .RowHeaders.Item(13, 0) = "Custom Design Storms"
        End With
        SettingsGrid.Rows(0).IsReadOnly = True
        SettingsGrid.Rows(5).IsReadOnly = True
        SettingsGrid.Rows(10).IsReadOnly = True
        SettingsGrid.GridLinesVisibility = C1.WPF.FlexGrid.GridLinesVisibility.All

        SettingsGrid(1, 0) = ProjTitle

        ' setup the combo boxes
        cmbU = New ComboBox
        cmbU.Margin = New Thickness(-4, 1, -4, 1)
        cmbU.Items.Add("U.S. Customary")
        cmbU.Items.Add("Metric")
        SettingsGrid(2, 0) = cmbU
        If GoMetric = True Then
            cmbU.SelectedIndex = 1
        Else
            cmbU.SelectedIndex = 0
        End If

        cmbTI = New ComboBox
        cmbTI.Margin = New Thickness(-4, 1, -4, 1)
        cmbTI.ToolTip = "Time Increment for this project"
        cmbTI.Items.Add("1")
        cmbTI.Items.Add("2")
        cmbTI.Items.Add("3")
        cmbTI.Items.Add("4")
        cmbTI.Items.Add("5")
        cmbTI.Items.Add("6")
        cmbTI.Items.Add("10")
        cmbTI.Items.Add("15")
        cmbTI.Items.Add("30")
        SettingsGrid(3, 0) = cmbTI
        ' Maps minutes to list position: 1-6 sit at minute-1, while 10, 15 and 30 sit at 6, 7 and
        ' 8, so Dur = 15 selects index 7. Any other value leaves the new combo unselected.
        Select Case Dur
            Case 1, 2, 3, 4, 5, 6
                cmbTI.SelectedIndex = Dur - 1
            Case 10
                cmbTI.SelectedIndex = 6
            Case 15
                cmbTI.SelectedIndex = 7
            Case 30
                cmbTI.SelectedIndex = 8
        End Select

        ' "0.###" drops trailing zeros: 484 shows as "484", 0.208 as "0.208".
        SettingsGrid(4, 0) = Format(ShapeFactor, "0.###")

        cmbDTI = New ComboBox
        cmbDTI.Margin = New Thickness(-4, 1, -4, 1)
        cmbDTI.ToolTip = "Default Time Increment for new projects"
        cmbDTI.Items.Add("1")
        cmbDTI.Items.Add("2")
        cmbDTI.Items.Add("3")
        cmbDTI.Items.Add("4")
        cmbDTI.Items.Add("5")
        cmbDTI.Items.Add("6")
        cmbDTI.Items.Add("10")
        cmbDTI.Items.Add("15")
        cmbDTI.Items.Add("30")
        SettingsGrid(6, 0) = cmbDTI
        Select Case DefaultTimeInterval
            Case 1, 2, 3, 4, 5, 6
                cmbDTI.SelectedIndex = DefaultTimeInterval - 1
            Case 10
                cmbDTI.SelectedIndex = 6
            Case 15
                cmbDTI.SelectedIndex = 7
            Case 30
                cmbDTI.SelectedIndex = 8
        End Select

        ' The coefficients keep at least two decimals, so 0.6 shows as "0.60" and 3.3 as "3.30".
        SettingsGrid(7, 0) = Format(DefaultnValue, "0.000")
        SettingsGrid(8, 0) = Format(DefaultOrificeCoeff, "0.00#")
        SettingsGrid(9, 0) = Format(DefaultWeirCoeff, "0.00#")

        SettingsGrid(11, 0) = AutoSaveIDF
        SettingsGrid(12, 0) = AutoSavePrecip
        SettingsGrid(13, 0) = AutoSaveCustomStorm

        SettingsGrid.CellFactory = New MyCellFactory
        ' Column 0 is the only column; star width makes it fill the space left of the row headers.
        SettingsGrid.Columns(SettingsGrid.Columns.Count - 1).MinWidth = 1
        SettingsGrid.Columns(SettingsGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        SettingsGrid.Select(-1, -1, False)
    End Sub
    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click
        Close()
    End Sub
    ''' <summary>
    ''' Tries a current-culture parse that takes sign, decimal point and exponent but not trailing
    ''' text. Failing that, Val takes the leading number, so "12 ft" gives 12 and empty or
    ''' non-numeric text gives 0.
    ''' </summary>
    Private Function ParseCell(value As Object) As Double
        Dim s As String = Convert.ToString(value, System.Globalization.CultureInfo.CurrentCulture)
        Dim result As Double
        If Double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, result) Then Return result
        Return Val(s)
    End Function
    ''' <summary>
    ''' The unit switch runs first because it rewrites the shape-factor and weir cells that are
    ''' parsed afterwards.
    ''' </summary>
    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        ' set global settings variables
        ProjTitle = SettingsGrid(1, 0)

        ' Cancel restores the combo to the current system. OK flips GoMetric and loads that
        ' system's shape factor and weir coefficient into the cells.
        Select Case cmbU.SelectedIndex
            Case 1
                If GoMetric = False Then
                    Msg = "Changing system units will automatically start a new project."
                    Dim rslt As Object = Wks.MessageBox.Show(Msg, "Change System Units", Wks.MessageBoxButton.OKCancel, Wks.MessageBoxImage.Exclamation)
                    If rslt = Wks.MessageBoxResult.Cancel Then
                        cmbU.SelectedIndex = 0
                    Else
                        GoMetric = True
                        My.Settings.GoMetric = GoMetric
                        SettingsGrid(4, 0) = "0.208"
                        SettingsGrid(9, 0) = "1.84"
                    End If
                End If
            Case Else
                If GoMetric = True Then
                    Msg = "Changing system units will automatically start a new project."
                    Dim rslt As Object = Wks.MessageBox.Show(Msg, "Change System Units", Wks.MessageBoxButton.OKCancel, Wks.MessageBoxImage.Exclamation)
                    If rslt = Wks.MessageBoxResult.Cancel Then
                        cmbU.SelectedIndex = 1
                    Else
                        GoMetric = False
                        My.Settings.GoMetric = GoMetric
                        SettingsGrid(4, 0) = "484"
                        SettingsGrid(9, 0) = "3.3"
                    End If
                End If
        End Select

        Dur = Val(cmbTI.SelectedItem)
        DefaultTimeInterval = Val(cmbDTI.SelectedItem)
        ShapeFactor = ParseCell(SettingsGrid(4, 0))
        DefaultnValue = ParseCell(SettingsGrid(7, 0))
        ' Outside the open range (0, 1), including text that ParseCell turns into 0, the n-value
        ' falls back to 0.013.
        If DefaultnValue <= 0 Or DefaultnValue >= 1 Then DefaultnValue = 0.013

        DefaultOrificeCoeff = ParseCell(SettingsGrid(8, 0))
        If DefaultOrificeCoeff <= 0 Or DefaultOrificeCoeff >= 1 Then DefaultOrificeCoeff = 0.6

        DefaultWeirCoeff = ParseCell(SettingsGrid(9, 0))
        ' Outside (0, 4] the weir coefficient takes the current system's value, so 5 becomes 3.3
        ' in U.S. units.
        If DefaultWeirCoeff <= 0 Or DefaultWeirCoeff > 4 Then
            If GoMetric = True Then
                DefaultWeirCoeff = 1.84
            Else
                DefaultWeirCoeff = 3.3
            End If
        End If

        ' Only the values stored below reach My.Settings; the title, Dur and the autosave flags
        ' stay in the globals.
        AutoSaveIDF = SettingsGrid(11, 0)
        AutoSavePrecip = SettingsGrid(12, 0)
        AutoSaveCustomStorm = SettingsGrid(13, 0)
        My.Settings.TISetting = DefaultTimeInterval
        My.Settings.ShapeFactorSetting = ShapeFactor
        My.Settings.DefaultnValueSetting = DefaultnValue
        My.Settings.DefaultOrificeCoeffSetting = DefaultOrificeCoeff
        My.Settings.DefaultWeirCoeffSetting = DefaultWeirCoeff

        ' save default settings
        My.Settings.Save()

        ' Redraws from the globals, so clamped values replace what was typed.
        SetupInputGrid()
    End Sub

    ''' <summary>
    ''' Sets factory values for the current unit system and turns autosave off, then redraws;
    ''' nothing is saved until OK.
    ''' </summary>
    Private Sub DefaultsBut_Click(sender As Object, e As RoutedEventArgs) Handles DefaultsBut.Click
        Msg = "Reset this table to factory values?"
        Dim rslt As Object = Wks.MessageBox.Show(Msg, "Reset Settings", Wks.MessageBoxButton.YesNo, Wks.MessageBoxImage.Question)
        If rslt = Wks.MessageBoxResult.No Then Exit Sub
        ' metric defaults
        If GoMetric = True Then
            Dur = 2
            DefaultTimeInterval = 2
            ShapeFactor = 0.208
            DefaultnValue = 0.013
            DefaultOrificeCoeff = 0.6
            DefaultWeirCoeff = 1.84
        Else      'set to US defaults
            Dur = 2
            DefaultTimeInterval = 2
            ShapeFactor = 484
            DefaultnValue = 0.013
            DefaultOrificeCoeff = 0.6
            DefaultWeirCoeff = 3.3
        End If
        AutoSaveIDF = False
        AutoSavePrecip = False
        AutoSaveCustomStorm = False
        SetupInputGrid()
    End Sub

    ''' <summary>
    ''' Row 0 always moves to row 1. Rows 5 and 10 move down if LastRow was above them and up
    ''' otherwise. Down from row 4 gives LastRow 4, so the cursor skips to 6; Up from 6 lands on 4.
    ''' </summary>
    Private Sub SettingsGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles SettingsGrid.SelectionChanged
        Dim CurrentRow As Integer
        CurrentRow = SettingsGrid.Selection.TopRow
        ' if selection in a group header row, move to the neighbouring row
        If CurrentRow = 0 Or CurrentRow = 5 Or CurrentRow = 10 Then
            Select Case CurrentRow
                Case 0      ' jump down one
                    SettingsGrid.Select(CurrentRow + 1, 0)
                    CurrentRow = CurrentRow + 1
                Case Is > LastRow   ' down arrow jump down one
                    SettingsGrid.Select(CurrentRow + 1, 0)
                Case Else   ' up arrow, jump up one
                    SettingsGrid.Select(CurrentRow - 1, 0)
            End Select
        End If

    End Sub

    Private Sub SettingsGrid_SelectionChanging(sender As Object, e As CellRangeEventArgs) Handles SettingsGrid.SelectionChanging
        LastRow = SettingsGrid.Selection.TopRow
    End Sub
End Class
