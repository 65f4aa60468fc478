' Shows and edits project settings (title, unit system and default hydraulic coefficients) in a
' one-column FlexGrid dialog, then writes them to My.Settings. On Loaded the grid is rebuilt as a
' fixed set of group rows and value rows, and SetupInputGrid fills labels, dropdowns and current
' values. Row numbers are hard-coded, so loading, setup, selection handling and OK must all agree
' on them. OK copies cells back to settings and may reset defaults when the unit system changes;
' the Defaults button resets the values and rebuilds the grid.
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls

Public Class ProjectSettings

    ''' <summary>
    ''' Units dropdown placed in row 2; index 0 is U.S. Customary, 1 is Metric, and OkBut_Click
    ''' reads it.
    ''' </summary>
    Dim cmbU As New ComboBox
    ''' <summary>
    ''' Curb opening dropdown placed in row 12; index 0 is Horiz, 1 is Inclined.
    ''' </summary>
    Dim cmbA As New ComboBox
    ''' <summary>
    ''' Top row of the selection before it changes, so SelectionChanged can tell whether the user
    ''' moved up or down.
    ''' </summary>
    Dim LastRow As Integer

    Sub New()
        ' This method is required by the Wpf Designer.
        ' Add any initialization after the InitializeComponent() call.
        InitializeComponent()

        'Center on screen
        Dim h As Double = SystemParameters.WorkArea.Height  'Get work area height
        Dim w As Double = SystemParameters.WorkArea.Width
        WindowState = WindowState.Normal
        Left = (w - Width) * 0.5                           'Center
        ' With a work area 1000 high and a form 400 high, Top = 600 * 0.3 = 180.
        Top = (h - Height) * 0.3                           '30% of extra space above form, 70% below
        ' A form larger than the work area gives a negative offset, so the window falls back to
        ' plain screen centering.
        If Top < 0 Or Left < 0 Then WindowStartupLocation = WindowStartupLocation.CenterScreen

    End Sub
    Private Sub ProjectSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Unbinds the grid so the rows below can be added by hand.
        SettingsGrid.ItemsSource = Nothing
        SettingsGrid.RowHeaders.Rows.Clear()
        SettingsGrid.ColumnHeaders.Columns.Clear()
        SettingsGrid.Rows.Clear()                        'Clear grid rows
        SettingsGrid.Columns.Clear()                     'Clear grid columns
        SettingsGrid.Columns.Add(New Column())           'Add a blank column
        ' Final layout is rows 0 to 17, with group rows at 0, 3, 5, 9, 11 and 15.
        SettingsGrid.Rows.Add(New GroupRow())            'This Project Only

        SettingsGrid.Rows.Add(New Row()) 'Title
        SettingsGrid.Rows.Add(New Row()) 'Units
        SettingsGrid.Rows.Add(New GroupRow()) 'Channel defaults
        SettingsGrid.Rows.Add(New Row()) 'No settings
        SettingsGrid.Rows.Add(New GroupRow()) 'Weir defaults
        SettingsGrid.Rows.Add(New Row()) 'OK
        SettingsGrid.Rows.Add(New Row()) 'OK
        SettingsGrid.Rows.Add(New Row()) 'OK
        SettingsGrid.Rows.Add(New GroupRow()) 'Orifice defaults
        SettingsGrid.Rows.Add(New Row()) 'OK
        SettingsGrid.Rows.Add(New GroupRow()) 'Inlet defaults
        SettingsGrid.Rows.Add(New Row()) 'OK
        SettingsGrid.Rows.Add(New Row()) 'OK
        SettingsGrid.Rows.Add(New Row()) 'OK
        SettingsGrid.Rows.Add(New GroupRow()) 'Hydrology
        SettingsGrid.Rows.Add(New Row()) 'OK
        SettingsGrid.Rows.Add(New Row()) 'OK

        'Set collapsed state of groups
        Dim group1 As GroupRow
        ' A group row's Index is its row number. Only Channel Defaults (row 3) starts collapsed,
        ' since it holds just the "No Settings" row.
        For Each group1 In SettingsGrid.Rows.OfType(Of GroupRow)()
            Select Case group1.Index
                Case 0 'This project only
                    group1.IsCollapsed = False
                Case 3 'Channel defaults
                    group1.IsCollapsed = True
                Case 5 'Weir
                    group1.IsCollapsed = False
                Case 9 'Orifice
                    group1.IsCollapsed = False
                Case 11 'Inlet
                    group1.IsCollapsed = False
                Case 15 'Hydrology
                    group1.IsCollapsed = False
            End Select
        Next
        SetupInputGrid()
    End Sub

#Region "Setup Input Grid"
    Sub SetupInputGrid()

        With SettingsGrid.RowHeaders
            ' Row headers carry the setting names, so they get the wide column.
            .Columns(0).Width = New GridLength(175)
            .Columns(0).HorizontalAlignment = New HorizontalAlignment?(System.Windows.HorizontalAlignment.Right)
        End With

        SettingsGrid(0, 0) = "This Project Only"
        SettingsGrid(3, 0) = "Channel Defaults"
        SettingsGrid(5, 0) = "Weir Defaults"
        SettingsGrid(9, 0) = "Orifice Defaults"
        SettingsGrid(11, 0) = "Inlet Defaults"
        SettingsGrid(15, 0) = "Hydrology"

        'Size column
        SettingsGrid.Columns(0).Width = New GridLength(80)
        SettingsGrid.Columns(0).HorizontalAlignment = New HorizontalAlignment?(System.Windows.HorizontalAlignment.Center)

        'Selected cell border thickness
        SettingsGrid.Marquee.StrokeThickness = 1

        'Set column headers
        With SettingsGrid
            .ColumnHeaders.Rows(0).Height = "0" 'hide the first row
            .ColumnHeaders.Rows(0).HorizontalAlignment = New HorizontalAlignment?(System.Windows.HorizontalAlignment.Center)
            .Columns(0).HorizontalAlignment = New HorizontalAlignment?(System.Windows.HorizontalAlignment.Center)
            .ColumnHeaders(0, 0) = "Input"

            .RowHeaders(1, 0) = "Title"
            .Rows(2).Height = 26
            .RowHeaders(2, 0) = "Units"
            .RowHeaders(4, 0) = "No Settings Required"
            .RowHeaders(6, 0) = "Weir Coeff Sharp-Crested"
            .RowHeaders(7, 0) = "Weir Coeff Cipoletti"
            .RowHeaders(8, 0) = "Weir Coeff Broad-Crested"
            .RowHeaders(10, 0) = "Orifice Coeff"
            .RowHeaders(12, 0) = "Curb Opening Type"
            .RowHeaders(13, 0) = "Gutter n-value"
            .RowHeaders(14, 0) = "Q vs. Depth Incr, " + UnitQ
            .RowHeaders(16, 0) = "Minimum Tc, min"
            .RowHeaders(17, 0) = "NRCS Shape Factor"

        End With

        'Set uneditable rows
        SettingsGrid.Rows(0).IsReadOnly = True
        ' These are the same group rows that SettingsGrid_SelectionChanged steps over.
        SettingsGrid.Rows(3).IsReadOnly = True
        SettingsGrid.Rows(5).IsReadOnly = True
        SettingsGrid.Rows(9).IsReadOnly = True
        SettingsGrid.Rows(11).IsReadOnly = True
        SettingsGrid.Rows(15).IsReadOnly = True

        SettingsGrid.GridLinesVisibility = C1.WPF.FlexGrid.GridLinesVisibility.All

        SettingsGrid(1, 0) = ProjTitle

        'Units cells; add dropdowns
        cmbU = New ComboBox
        ' A fresh combo is built on every call, so a grid rebuilt after OK or a reset shows the
        ' current GoMetric. The negative side margins stretch it to the cell edges.
        cmbU.Margin = New Thickness(-4, 1, -4, 1)
        cmbU.Items.Add("U.S. Customary") : cmbU.Items.Add("Metric")
        SettingsGrid(2, 0) = cmbU
        Select Case GoMetric
            Case True
                cmbU.SelectedIndex = 1
            Case Else
                cmbU.SelectedIndex = 0
        End Select

        cmbA = New ComboBox
        cmbA.Margin = New Thickness(-4, 1, -4, 1)
        cmbA.Items.Add("Horiz") : cmbA.Items.Add("Inclined")
        SettingsGrid(12, 0) = cmbA
        ' Any unrecognised DCurbOpening text shows as Horiz.
        Select Case DCurbOpening
            Case "Horiz"
                cmbA.SelectedIndex = 0
            Case "Inclined"
                cmbA.SelectedIndex = 1
            Case Else
                cmbA.SelectedIndex = 0
        End Select
        ' Read-only keeps the grid's text editor off this cell, so the value changes only through
        ' the dropdown.
        SettingsGrid.Rows(12).IsReadOnly = True

        'Get current values
        SettingsGrid(6, 0) = Format(SharpCrestedWeirCoeff, "0.00#")
        ' "0.00#" keeps two to three decimals, so 1.7 shows as "1.70" and 3.367 as "3.367".
        SettingsGrid(7, 0) = Format(Ccip, "0.00#")
        SettingsGrid(8, 0) = Format(BroadCrestedWeirCoeff, "0.00#")
        SettingsGrid(10, 0) = Format(OrificeCoefficient, "0.00#")
        SettingsGrid(13, 0) = Format(DGutterNv, "0.000")
        SettingsGrid(14, 0) = Format(DQIncr, UnitFormat)
        SettingsGrid(16, 0) = Format(MinTc, "0")
        ' "0.###" shows 484 as "484" and 0.208 as "0.208".
        SettingsGrid(17, 0) = Format(ShapeFactor, "0.###")

        SettingsGrid.CellFactory = New MyCellFactory()
        SettingsGrid.Columns(SettingsGrid.Columns.Count - 1).MinWidth = 1 'allow the column to become thinner
        ' The star width makes the single value column fill the rest of the grid.
        SettingsGrid.Columns(SettingsGrid.Columns.Count - 1).Width = New GridLength(1, GridUnitType.Star)

        ' Selecting (-1, -1) clears the selection, so no cell is highlighted.
        SettingsGrid.Select(-1, -1, False) 'move away so no blue
    End Sub
#End Region

    Private Sub CloseBut_Click(sender As Object, e As RoutedEventArgs) Handles CloseBut.Click
        ' Only unsaved grid edits are dropped. Values already changed by ResetToDefaults stay
        ' changed in memory, though My.Settings is written only by OK.
        Close() 'close form without saving changes
    End Sub

    Private Sub DefaultsBut_Click(sender As Object, e As RoutedEventArgs) Handles DefaultsBut.Click

        Msg = "Reset this table to factory values?"
        Dim response As MessageBoxResult = MessageBox.Show(Msg, "Reset Settings", MessageBoxButton.YesNo, MessageBoxImage.Question)
        ' Only a Yes answer gets past this point.
        If response = MessageBoxResult.No Then Return

        ResetToDefaults()
    End Sub

    Private Sub SettingsGrid_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles SettingsGrid.SelectionChanged
        'Prevent selection of titles

        Dim row = SettingsGrid.Selection.TopRow

        ' Row 0 has nothing above it, so it always moves down to row 1. For other group rows the
        ' direction follows LastRow: arriving at row 5 from row 4 jumps to row 6, and arriving
        ' from row 6 jumps back to row 4. The new target is a value row, so the jump does not
        ' repeat.
        If row = 0 Or row = 3 Or row = 5 Or row = 9 Or row = 11 Or row = 15 Then
            'Jump down or up
            Select Case row
                Case 0 : SettingsGrid.Select(row + 1, 0) : row = row + 1
                Case Else
                    If row > LastRow Then SettingsGrid.Select(row + 1, 0) Else SettingsGrid.Select(row - 1, 0)
            End Select
        End If
    End Sub

    Private Sub SettingsGrid_SelectionChanging(sender As Object, e As CellRangeEventArgs) Handles SettingsGrid.SelectionChanging
        ' Runs before SelectionChanged, while Selection still holds the old position.
        LastRow = SettingsGrid.Selection.TopRow
    End Sub

    Private Sub OkBut_Click(sender As Object, e As RoutedEventArgs) Handles OkBut.Click
        'Save table to Settings file
        ProjTitle = SettingsGrid(1, 0) 'Copy Project Title

        'Set system of units
        Select Case cmbU.SelectedIndex
            ' Changing units asks for confirmation. Cancel puts the dropdown back. Accepting flips
            ' GoMetric and calls ResetToDefaults, which rebuilds the grid and dropdowns. The title
            ' was already copied above, so it survives, but every value read below comes from the
            ' reset grid.
            Case 0 'English units
                If GoMetric = True Then
                    Msg = "Changing system units will automatically start a new project."
                    Dim response As Object = MessageBox.Show(Msg, "Change System Units", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation)
                    If response = MessageBoxResult.Cancel Then
                        cmbU.SelectedIndex = 1
                    Else
                        GoMetric = False
                        ResetToDefaults()
                    End If
                End If

            Case 1 'Metric
                If GoMetric = False Then
                    Msg = "Changing system units will automatically start a new project."
                    Dim response As Object = MessageBox.Show(Msg, "Change System Units", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation)
                    If response = MessageBoxResult.Cancel Then
                        cmbU.SelectedIndex = 0
                    Else
                        GoMetric = True
                        ResetToDefaults()
                    End If
                End If
        End Select
        ' Sets GoMetric from the final dropdown state; after a Cancel this leaves it unchanged.
        Select Case cmbU.SelectedIndex
            Case 0 : GoMetric = False
            Case Else : GoMetric = True
        End Select

        My.Settings.GoMetric = GoMetric
        My.Settings.WrCSharp = DefineChannel.ParseCell(SettingsGrid(6, 0))
        My.Settings.WrCCipoletti = DefineChannel.ParseCell(SettingsGrid(7, 0))
        My.Settings.WrCBroad = DefineChannel.ParseCell(SettingsGrid(8, 0))
        My.Settings.OrCo = DefineChannel.ParseCell(SettingsGrid(10, 0))
        ' Reads cmbA after any rebuild above, so a reset here always gives Horiz.
        Select Case cmbA.SelectedIndex
            Case 0 : DCurbOpening = "Horiz"
            Case Else : DCurbOpening = "Inclined"
        End Select
        My.Settings.CurbType = DCurbOpening
        My.Settings.GutterNv = DefineChannel.ParseCell(SettingsGrid(13, 0))
        My.Settings.QIncrement = DefineChannel.ParseCell(SettingsGrid(14, 0))
        ' Val reads leading numeric text ("7.5 min" gives 7.5, "abc" gives 0), and CInt then
        ' rounds 7.5 to 8.
        My.Settings.MinTc = CInt(Val(SettingsGrid(16, 0)))
        My.Settings.ShapeFactorSetting = DefineChannel.ParseCell(SettingsGrid(17, 0))

        InitializeUnits()
        My.Settings.Save()
        ' Rebuilds the grid from the current in-memory values after saving.
        SetupInputGrid()

    End Sub
    ''' <summary>
    ''' Picks the metric or U.S. coefficient set from GoMetric. It changes only in-memory values,
    ''' not My.Settings, and redraws the grid so the dialog shows them.
    ''' </summary>
    Public Sub ResetToDefaults()
        If GoMetric = True Then
            BroadCrestedWeirCoeff = 1.7
            SharpCrestedWeirCoeff = 1.84
            Ccip = 1.83
            OrificeCoefficient = 0.6
            DQIncr = 0.02
            ShapeFactor = 0.208
        Else
            BroadCrestedWeirCoeff = 3.09
            SharpCrestedWeirCoeff = 3.33
            Ccip = 3.367
            OrificeCoefficient = 0.6
            DQIncr = 0.5
            ShapeFactor = 484
        End If
        ' These defaults are the same for both unit systems.
        DCurbOpening = "Horiz"
        DGutterNv = 0.013
        MinTc = 5

        SetupInputGrid()
    End Sub
End Class
