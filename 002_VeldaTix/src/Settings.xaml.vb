' Shows and edits application settings in a one-column FlexGrid with three collapsible groups:
' project values in rows 1-5, user defaults in rows 7-11 and autosave switches in rows 13-15. Rows
' 0, 6 and 12 are the group headers. SetupInputGrid copies the shared globals into cells and
' freshly built combo boxes. OK validates the cells, including Begin,End critical time spans,
' writes them to the globals, saves the defaults through My.Settings and redraws. The factory
' reset changes only the globals before redrawing. SelectionChanging records the row being left,
' so SelectionChanged can step past header rows in the direction of travel.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.Math
Public Class Settings

    ''' <summary>
    ''' SetupInputGrid replaces these combos with new instances on every call, so OkBut_Click always
    ''' reads the combos currently hosted in the grid.
    ''' </summary>
    Dim cmbTI As New ComboBox
    Dim cmbDTI As New ComboBox
    Dim cmbU As New ComboBox
    Dim cmbVol As New ComboBox

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Dim ScreenHeight As Double = SystemParameters.WorkArea.Height
        Dim ScreenWidth As Double = SystemParameters.WorkArea.Width
        Me.WindowState = WindowState.Normal
        ' Centres horizontally and places the window 30% of the spare height down; a 1040-high
        ' work area and a 600-high window give Top = 132.
        Me.Left = (ScreenWidth - Me.Width) * 0.5
        Me.Top = (ScreenHeight - Me.Height) * 0.3
        ' A window larger than the work area gives a negative offset, so placement falls back to
        ' CenterScreen.
        If Me.Top < 0 Or Me.Left < 0 Then Me.WindowStartupLocation = WindowStartupLocation.CenterScreen

    End Sub

    Private Sub Settings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' The grid is built purely by code, and every cell index used later assumes the row order
        ' added below.
        SettingsGrid.ItemsSource = Nothing
        SettingsGrid.RowHeaders.Rows.Clear()
        SettingsGrid.ColumnHeaders.Columns.Clear()
        SettingsGrid.Rows.Clear()
        SettingsGrid.Columns.Clear()


        With SettingsGrid
            .Columns.Add(New C1.WPF.FlexGrid.Column)
            ' Rows 0, 6 and 12 are group headers; rows 5 and 11 hold "Begin,End" time spans as
            ' text.
            .Rows.Add(New C1.WPF.FlexGrid.GroupRow)
            .Rows.Add(New C1.WPF.FlexGrid.Row)
            .Rows.Add(New C1.WPF.FlexGrid.Row)
            .Rows.Add(New C1.WPF.FlexGrid.Row)
            .Rows.Add(New C1.WPF.FlexGrid.Row)
            .Rows.Add(New C1.WPF.FlexGrid.Row)
            .Rows.Add(New C1.WPF.FlexGrid.GroupRow)
            .Rows.Add(New C1.WPF.FlexGrid.Row)
            .Rows.Add(New C1.WPF.FlexGrid.Row)
            .Rows.Add(New C1.WPF.FlexGrid.Row)
            .Rows.Add(New C1.WPF.FlexGrid.Row)
            .Rows.Add(New C1.WPF.FlexGrid.Row)
            .Rows.Add(New C1.WPF.FlexGrid.GroupRow)
            .Rows.Add(New C1.WPF.FlexGrid.Row)
            .Rows.Add(New C1.WPF.FlexGrid.Row)
            .Rows.Add(New C1.WPF.FlexGrid.Row)

            Dim G As C1.WPF.FlexGrid.GroupRow
            For Each G In .Rows.OfType(Of C1.WPF.FlexGrid.GroupRow)()
                ' Indexes match the GroupRow positions above; only the autosave group at row 12
                ' starts collapsed.
                Select Case G.Index
                    Case 0, 6
                        G.IsCollapsed = False
                    Case 12
                        G.IsCollapsed = True
                End Select
            Next
        End With

        SetupInputGrid()

    End Sub
    ''' <summary>
    ''' Overwrites every value cell and recreates the combos from the globals, so unapplied edits
    ''' are lost. It runs on load, after OK and after a factory reset.
    ''' </summary>
    Public Sub SetupInputGrid()

        With SettingsGrid.RowHeaders
            .Columns(0).Width = New System.Windows.GridLength(195)
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Right
        End With

        SettingsGrid(0, 0) = "This Project Only"
        SettingsGrid(6, 0) = "User Defaults"
        SettingsGrid(12, 0) = "Autosave Files"

        SettingsGrid.Columns(0).Width = New System.Windows.GridLength(90)
        SettingsGrid.Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
        With SettingsGrid
            ' A zero-height header row hides the column header, so the "Input" caption is never
            ' visible.
            .ColumnHeaders.Rows(0).Height = "0"
            .ColumnHeaders.Rows(0).HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = Windows.HorizontalAlignment.Center

            .ColumnHeaders(0, 0) = "Input"
            .RowHeaders(1, 0) = "Project Title"
            .RowHeaders(2, 0) = "Units"
            .RowHeaders(3, 0) = "Time Interval, min"
            .RowHeaders(4, 0) = "NRCS Shape Factor"
            .RowHeaders(5, 0) = "Critical Time Span, hrs (Begin,End)"
            .RowHeaders(7, 0) = "Time Interval, min"
            .RowHeaders(8, 0) = "Manning's n-value"
            .RowHeaders(9, 0) = "Orifice Coefficient"
            .RowHeaders(10, 0) = "Weir Coefficient"
            .RowHeaders(11, 0) = "Critical Time Span, hrs (Begin,End)"
            .RowHeaders(13, 0) = "I-D-F Curves"
            .RowHeaders(14, 0) = "Rainfall Precipitation"
            .RowHeaders(15, 0) = "Custom Design Storms"

            ' Every row, including those hosting combo boxes, gets a height of 26.
            For X = 0 To (.Rows.Count - 1)
                .Rows(X).Height = 26
            Next
        End With

        SettingsGrid.Rows(0).IsReadOnly = True
        SettingsGrid.Rows(6).IsReadOnly = True
        SettingsGrid.Rows(12).IsReadOnly = True
        SettingsGrid.Marquee.StrokeThickness = 1
        SettingsGrid.GridLinesVisibility = C1.WPF.FlexGrid.GridLinesVisibility.All

        SettingsGrid(1, 0) = ProjTitle

        cmbU = New ComboBox
        cmbU.Margin = New Thickness(-4, 1, -4, 1)
        cmbU.Items.Add("U.S. Customary")
        cmbU.Items.Add("Metric")
        SettingsGrid(2, 0) = cmbU
        If GoMetric Then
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
        ' 8. Dur = 10 selects index 6. The empty Case Else leaves an unlisted value with no
        ' selection.
        Select Case Dur
            Case 1, 2, 3, 4, 5, 6
                cmbTI.SelectedIndex = Dur - 1
            Case 10
                cmbTI.SelectedIndex = 6
            Case 15
                cmbTI.SelectedIndex = 7
            Case 30
                cmbTI.SelectedIndex = 8
            Case Else

        End Select

        ' "0.###" drops trailing zeros: 484 shows as "484", 0.208 as "0.208".
        SettingsGrid(4, 0) = Format(ShapeFactor, "0.###")
        ' The span is written as "Begin,End" text, e.g. 6 and 18 give "6,18"; OkBut_Click splits
        ' it back on the comma.
        SettingsGrid(5, 0) = CriticalTimeFrom.ToString & "," & CriticalTimeTo.ToString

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
        SettingsGrid(7, 0) = cmbDTI
        Select Case DefaultTimeInterval
            Case 1, 2, 3, 4, 5, 6
                cmbDTI.SelectedIndex = DefaultTimeInterval - 1
            Case 10
                cmbDTI.SelectedIndex = 6
            Case 15
                cmbDTI.SelectedIndex = 7
            Case 30
                cmbDTI.SelectedIndex = 8
            Case Else

        End Select

        ' The n-value shows three decimals (0.013); the coefficients keep at least two, so 0.6
        ' shows as "0.60".
        SettingsGrid(8, 0) = Format(DefaultnValue, "0.000")
        SettingsGrid(9, 0) = Format(DefaultOrificeCoeff, "0.00#")
        SettingsGrid(10, 0) = Format(DefaultWeirCoeff, "0.00#")
        SettingsGrid(11, 0) = DefCriticalTimeFrom.ToString & "," & DefCriticalTimeTo.ToString

        SettingsGrid(13, 0) = AutoSaveIDF
        SettingsGrid(14, 0) = AutoSavePrecip
        SettingsGrid(15, 0) = AutoSaveCustomStorm

        SettingsGrid.CellFactory = New MyCellFactory

        ' Column 0 is the only column; star width makes it fill the space beside the row headers.
        SettingsGrid.Columns(SettingsGrid.Columns.Count - 1).MinWidth = 1
        SettingsGrid.Columns(SettingsGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)
        SettingsGrid.Select(-1, -1)

    End Sub

    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Tries a current-culture parse that takes sign, decimal point and exponent but not trailing
    ''' text. Failing that, Val reads the leading number, so "12 ft" gives 12 and empty or
    ''' non-numeric text gives 0.
    ''' </summary>
    Private Function ParseCell(value As Object) As Double
        Dim s As String = Convert.ToString(value, System.Globalization.CultureInfo.CurrentCulture)
        Dim result As Double
        If Double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.CurrentCulture, result) Then Return result
        Return Val(s)
    End Function

    ''' <summary>
    ''' Order matters: the unit switch rewrites the shape-factor and weir cells before they are
    ''' parsed, and the storm check can exit before any value is applied.
    ''' </summary>
    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        Dim T As String

        ProjTitle = SettingsGrid(1, 0)

        ' Cancel restores the combo to the current system. OK flips GoMetric, stores it in
        ' My.Settings and loads that system's shape factor and weir coefficient into the cells.
        Select Case cmbU.SelectedIndex
            Case 1
                If Not GoMetric Then
                    Msg = "Changing system units will automatically start a new project."
                    Dim result As Object = Windows.MessageBox.Show(Msg, "Change System Units", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation)
                    If result = Windows.MessageBoxResult.Cancel Then
                        cmbU.SelectedIndex = 0
                    Else
                        GoMetric = True
                        My.Settings.GoMetric = GoMetric
                        SettingsGrid(4, 0) = "0.208"
                        SettingsGrid(10, 0) = "1.84"
                    End If
                End If
            Case Else
                If GoMetric Then
                    Msg = "Changing system units will automatically start a new project."
                    Dim result As Object = Windows.MessageBox.Show(Msg, "Change System Units", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation)
                    If result = Windows.MessageBoxResult.Cancel Then
                        cmbU.SelectedIndex = 1
                    Else
                        GoMetric = False
                        My.Settings.GoMetric = GoMetric
                        SettingsGrid(4, 0) = "484"
                        SettingsGrid(10, 0) = "3.3"
                    End If
                End If
        End Select

        ' For an active storm longer than 48 hours, a 1-minute interval in either combo is
        ' refused. The handler leaves before reading further cells, but a unit switch made above
        ' stays applied.
        If StmDur(StormIndex) > 48 And (Val(cmbTI.SelectedItem) = 1 Or Val(cmbDTI.SelectedItem) = 1) Then
            Msg = "The current active " & StmDur(StormIndex).ToString & "-Hr design storm requires a minimum Time Interval of 2-minutes."
            Windows.MessageBox.Show(Msg, "Selected Time Interval Too Short for Active Design Storm", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If


        ' Val turns the selected list text into minutes, so "10" gives 10.
        Dur = Val(cmbTI.SelectedItem)
        DefaultTimeInterval = Val(cmbDTI.SelectedItem)

        ' Non-numeric text gives 0, and the shape factor has no range check.
        ShapeFactor = ParseCell(SettingsGrid(4, 0))

        ' The span needs a comma and at least three characters, and only the first two
        ' comma-separated parts are read. "0,0" is accepted as is. Otherwise Begin must be
        ' non-negative and below End: "6,18" passes, while "18,6" or "12," (End 0) shows an error
        ' and resets the cell to "0,0".
        T = SettingsGrid(5, 0)
        If T.Contains(",") And T.Length >= 3 Then
            Dim S As String() = T.Split(CChar(","))
            CriticalTimeFrom = Val(S(0))
            CriticalTimeTo = Val(S(1))
            If CriticalTimeFrom = 0 And CriticalTimeTo = 0 Then
            ElseIf CriticalTimeFrom < 0 Or CriticalTimeFrom >= CriticalTimeTo Or CriticalTimeTo <= CriticalTimeFrom Then
                Msg = "Invalid Critical Span Setting"
                Msg += vbCr & "Please enter Beginning and Ending times separated by a comma"
                Windows.MessageBox.Show(Msg, "Critical Time Span for Volumetric Detention Criteria", MessageBoxButton.OK, MessageBoxImage.Error)
                CriticalTimeFrom = 0
                CriticalTimeTo = 0
                SettingsGrid(5, 0) = CriticalTimeFrom.ToString & "," & CriticalTimeTo.ToString
            End If
        Else
            Msg = "Invalid Critical Time Span Setting"
            Msg += vbCr & "Please enter Beginning and Ending times separated by a comma"
            Windows.MessageBox.Show(Msg, "Critical Time Span for Volumetric Detention Criteria", MessageBoxButton.OK, MessageBoxImage.Error)
            CriticalTimeFrom = 0
            CriticalTimeTo = 0
            SettingsGrid(5, 0) = CriticalTimeFrom.ToString & "," & CriticalTimeTo.ToString
        End If

        ' The default span in row 11 follows the same rules.
        T = SettingsGrid(11, 0)
        If T.Contains(",") And T.Length >= 3 Then
            Dim S As String() = T.Split(CChar(","))
            DefCriticalTimeFrom = Val(S(0))
            DefCriticalTimeTo = Val(S(1))
            If DefCriticalTimeFrom = 0 And DefCriticalTimeTo = 0 Then
            ElseIf DefCriticalTimeFrom < 0 Or DefCriticalTimeFrom >= DefCriticalTimeTo Or DefCriticalTimeTo <= DefCriticalTimeFrom Then
                Msg = "Invalid Default Critical Time Span Setting"
                Msg += vbCr & "Please enter Beginning and Ending times separated by a comma"
                Windows.MessageBox.Show(Msg, "Critical Time Span for Volumetric Detention Criteria", MessageBoxButton.OK, MessageBoxImage.Error)
                DefCriticalTimeFrom = 0
                DefCriticalTimeTo = 0
                SettingsGrid(11, 0) = DefCriticalTimeFrom.ToString & "," & DefCriticalTimeTo.ToString
            End If
        Else
            Msg = "Invalid Default Critical Time Span Setting"
            Msg += vbCr & "Please enter Beginning and Ending times separated by a comma"
            Windows.MessageBox.Show(Msg, "Critical Time Span for Volumetric Detention Criteria", MessageBoxButton.OK, MessageBoxImage.Error)
            DefCriticalTimeFrom = 0
            DefCriticalTimeTo = 0
            SettingsGrid(11, 0) = DefCriticalTimeFrom.ToString & "," & DefCriticalTimeTo.ToString
        End If

        ' Outside the open range (0, 1), including text that ParseCell turns into 0, the n-value
        ' falls back to 0.013.
        DefaultnValue = ParseCell(SettingsGrid(8, 0))
        If DefaultnValue <= 0 Or DefaultnValue >= 1 Then
            DefaultnValue = 0.013
        End If
        ' The orifice coefficient must also lie strictly between 0 and 1, else 0.6.
        DefaultOrificeCoeff = ParseCell(SettingsGrid(9, 0))
        If DefaultOrificeCoeff <= 0 Or DefaultOrificeCoeff >= 1 Then
            DefaultOrificeCoeff = 0.6
        End If
        ' Outside (0, 4] the weir coefficient takes the current system's value, so 5 becomes 3.3
        ' in U.S. units.
        DefaultWeirCoeff = ParseCell(SettingsGrid(10, 0))
        If (DefaultWeirCoeff <= 0 Or DefaultWeirCoeff > 4) Then
            If GoMetric Then
                DefaultWeirCoeff = 1.84
            Else
                DefaultWeirCoeff = 3.3
            End If
        End If

        ' CBool turns the autosave cell values into Boolean flags.
        AutoSaveIDF = CBool(SettingsGrid(13, 0))
        AutoSavePrecip = CBool(SettingsGrid(14, 0))
        AutoSaveCustomStorm = CBool(SettingsGrid(15, 0))

        ' Only defaults and the shape factor are persisted; the title, Dur, the project span and
        ' the autosave flags stay in the globals.
        My.Settings.TISetting = DefaultTimeInterval
        My.Settings.ShapeFactorSetting = ShapeFactor
        My.Settings.CriticalTimeStart = DefCriticalTimeFrom
        My.Settings.CriticalTimeEnd = DefCriticalTimeTo
        My.Settings.DefaultnValueSetting = DefaultnValue
        My.Settings.DefaultOrificeCoeffSetting = DefaultOrificeCoeff
        My.Settings.DefaultWeirCoeffSetting = DefaultWeirCoeff

        My.Settings.Save()

        ' Redraws from the globals, so clamped or reset values replace what was typed.
        SetupInputGrid()

    End Sub

    ''' <summary>
    ''' Nothing is written to My.Settings here; the values persist only if OK is pressed afterwards.
    ''' </summary>
    Private Sub DefaultsBut_Click(sender As Object, e As RoutedEventArgs) Handles DefaultsBut.Click
        Dim result As Object

        Dim Reset As Boolean = True

        Msg = "Reset this table to factory values?"
        result = Windows.MessageBox.Show(Msg, "Reset Settings", MessageBoxButton.YesNo, MessageBoxImage.Question)
        If result = MessageBoxResult.No Then Exit Sub

        ' Reset is True, so the second case matches GoMetric = True and loads the metric values.
        Select Case GoMetric
            Case False
                Dur = 2
                DefaultTimeInterval = 2
                ShapeFactor = 484
                DefaultnValue = 0.013
                DefaultOrificeCoeff = 0.6
                DefaultWeirCoeff = 3.3
            Case Reset
                Dur = 2
                DefaultTimeInterval = 2
                ShapeFactor = 0.208
                DefaultnValue = 0.013
                DefaultOrificeCoeff = 0.6
                DefaultWeirCoeff = 1.84
        End Select

        ' Both spans are cleared to 0,0 whatever the unit system.
        DefCriticalTimeFrom = 0
        DefCriticalTimeTo = 0
        CriticalTimeFrom = 0
        CriticalTimeTo = 0

        AutoSaveIDF = False
        AutoSavePrecip = False
        AutoSaveCustomStorm = False

        SetupInputGrid()

    End Sub

    ''' <summary>
    ''' Top row before a selection change, set in SettingsGrid_SelectionChanging and used below to
    ''' tell up from down.
    ''' </summary>
    Dim LastRow As Integer

    Private Sub SettingsGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles SettingsGrid.SelectionChanged
        Dim ThisRow As Integer = SettingsGrid.Selection.TopRow

        ' Row 0 always moves to row 1. Rows 6 and 12 move down if LastRow was above them and up
        ' otherwise. Down from row 5 gives LastRow 5, so the cursor skips to 7; Up from 7 lands on
        ' 5.
        Select Case ThisRow
            Case 0, 6, 12
                Select Case ThisRow
                    Case 0
                        SettingsGrid.Select(ThisRow + 1, 0)
                        ThisRow = ThisRow + 1
                    Case Is > LastRow
                        SettingsGrid.Select(ThisRow + 1, 0)
                    Case Else
                        SettingsGrid.Select(ThisRow - 1, 0)
                End Select

        End Select

    End Sub

    ''' <summary>
    ''' Runs before each selection change, so LastRow holds the row being left.
    ''' </summary>
    Private Sub SettingsGrid_SelectionChanging(sender As Object, e As CellRangeEventArgs) Handles SettingsGrid.SelectionChanging
        LastRow = SettingsGrid.Selection.TopRow
    End Sub
End Class
