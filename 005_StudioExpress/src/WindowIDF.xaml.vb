' Hosts a rainfall intensity-duration-frequency wizard and a precipitation manager in one tabbed
' window, and a ribbon selector switches between the two. The constructor restores the saved
' window bounds. The Loaded handler gives each grid fixed row and column counts before calling its
' Setup routine, because those routines write to cells by index. Storm selection, curve data, file
' names and the unsaved-change flags are module-level state shared with the rest of the program.
' Closing reads that state to prompt or autosave, and then stores the window bounds that the
' constructor reads on the next open.
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class WindowIDF
    Inherits System.Windows.Window

    Private WithEvents StateCombo As New System.Windows.Controls.ComboBox
    Private WithEvents textbox As New System.Windows.Controls.TextBox
    ''' <summary>
    ''' Reset to False when the window loads and when a new curve set is started.
    ''' </summary>
    Private FinishMe As Boolean = False
    Private PowerEq As Boolean = False
    Private UseFhaEquation As Boolean = False

    Public Sub New()
        InitializeComponent()
        Dim WorkHeight As Double = SystemParameters.WorkArea.Height
        Dim WorkWidth As Double = SystemParameters.WorkArea.Width
        Try
            ' Any failure while reading the stored bounds falls through to the proportional layout
            ' in the Catch block.
            Dim SavedBounds As Rect = My.Settings.IDFWindowPosition
            ' A zero-size rect means no bounds were stored yet, so the window gets the default
            ' layout.
            If SavedBounds.Width > 0 Or SavedBounds.Height > 0 Then
                Top = SavedBounds.Top
                Left = SavedBounds.Left
                ' Size is restored only when the window sizes manually; otherwise content sizing
                ' would override it.
                If SizeToContent = System.Windows.SizeToContent.Manual Then
                    Me.Width = SavedBounds.Width
                    Me.Height = SavedBounds.Height
                End If
            Else
                ' On a 1920x1040 work area the default 900x605 window lands at Left =
                ' (1920-900)*0.5 = 510 and Top = (1040-605)*0.4 = 174, so it sits slightly above
                ' centre.
                Me.Width = 900
                Me.Height = 605
                Left = (WorkWidth - Me.Width) * 0.5
                Top = (WorkHeight - Me.Height) * 0.4
                ' On a work area smaller than the default size, the offsets go negative and are
                ' clamped to 5.
                If Top < 0 Then Top = 5
                If Left < 0 Then Left = 5
            End If
        Catch ex As Exception
            ' Fallback sizing uses 85% of the work-area height and scales the width by the
            ' screen's aspect ratio times 0.9. For 1920x1040 that gives Height 884 and Width
            ' 884*1920*0.9/1040 = 1468.8.
            Me.Height = WorkHeight * 0.85
            Me.Width = Me.Height * WorkWidth * 0.9 / WorkHeight
            Left = (WorkWidth - Me.Width) * 0.5
            Top = (WorkHeight - Me.Height) * 0.4
            If Top < 0 Then Top = 5
            If Left < 0 Then Left = 5
        End Try
    End Sub

    Private Sub RibbonRain_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles RibbonRain.MouseUp
        ' Ribbon item 0 redraws and shows the IDF wizard on tab 0, and item 1 opens the
        ' precipitation manager on tab 6. The title shows the file that the active tool edits.
        Select Case RibbonRain.SelectedIndex
            Case 0
                PlotIDF()
                SetupIDFTable()
                MainTab.SelectedIndex = 0
                Title = "Rainfall IDF Wizard - " & IdfFilename
            Case 1
                MainTab.SelectedIndex = 6
                ' An out-of-range StormIndex is replaced by the first active storm, or by 1 when
                ' no storm is active.
                If StormIndex <= 0 Or StormIndex > NoStorms Then
                    StormIndex = 1
                    For SharedIndex = 1 To NoStorms
                        If ActiveStorm(SharedIndex) Then
                            StormIndex = SharedIndex
                            Exit For
                        End If
                    Next
                End If
                SetUpPrecipTable()
                Title = "Precipitation Manager - " & PrecipFilename
        End Select
    End Sub

    Private Sub WindowIDF_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Cancel at any prompt keeps the window open and skips saving the bounds. No discards that
        ' file's changes.
        If INeedSavedIDF Then
            If AutoSaveIDF = False Then
                Select Case MessageBox.Show("Save changes to IDF File?", "Studio Express", MessageBoxButton.YesNoCancel)
                    Case MessageBoxResult.Cancel
                        e.Cancel = True
                        Exit Sub
                    Case MessageBoxResult.No

                    Case MessageBoxResult.Yes
                        SaveIDFDialog()
                        ' A cancelled save dialog leaves the changes unsaved, so the window stays open.
                        If INeedSavedIDF Then e.Cancel = True : Exit Sub
                End Select
            Else
                ' With autosave on, the curves are written to the current path without asking.
                SaveIDFCurves()
            End If
            If INeedSavedPrecip Then
                If AutoSaveIDF = False Then
                    Select Case MessageBox.Show("Save changes to Precipitation File?", "Studio Express", MessageBoxButton.YesNoCancel)
                        Case MessageBoxResult.Cancel
                            e.Cancel = True
                            Exit Sub
                        Case MessageBoxResult.No

                        Case MessageBoxResult.Yes
                            SavePrecipDialog()
                            ' As with the IDF prompt, a cancelled save dialog keeps the window
                            ' open.
                            If INeedSavedPrecip Then e.Cancel = True : Exit Sub
                    End Select
                Else
                    SavePrecipFile()
                End If
            End If
        End If 'INeedSaved

        ' RestoreBounds holds the normal-state bounds even when the window is maximized or
        ' minimized, so the next open gets a usable size.
        My.Settings.IDFWindowPosition = Me.RestoreBounds
        My.Settings.Save()

    End Sub

    ''' <summary>
    ''' Opens a save dialog preset to the current file name. Only a confirmed save updates
    ''' IdfFilename (the name alone) and IDFFilePath (the full path) before the curves are written.
    ''' A cancelled dialog leaves both unchanged, and INeedSavedIDF keeps its value.
    ''' </summary>
    Public Sub SaveIDFDialog()
        Dim SaveDlg As New Microsoft.Win32.SaveFileDialog()
        ' Set filter for file extension and default file extension 
        SaveDlg.DefaultExt = ".idf"
        SaveDlg.Filter = "Rainfall file (.idf)|*.idf"
        SaveDlg.FileName = IdfFilename
        ' Display SaveFileDialog by calling ShowDialog method 
        Dim result? As Boolean = SaveDlg.ShowDialog()
        ' Get the selected file name and save 
        If result = True Then 'save button
            Dim Filename As String = SaveDlg.FileName
            IdfFilename = Path.GetFileName(SaveDlg.FileName)
            IDFFilePath = SaveDlg.FileName
            SaveIDFCurves()

        End If
    End Sub

    Private Sub WindowIDF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The ribbon's first visual child is treated as a Grid, and collapsing its first row to
        ' zero height hides that row.
        Dim RibbonGrid As Grid = VisualTreeHelper.GetChild(RibbonRain, 0)
        If RibbonGrid IsNot DBNull.Value Then
            RibbonGrid.RowDefinitions.Item(0).Height = New GridLength(0)
        End If

        ' Selects the first active storm. If none is active and the current index is out of range,
        ' storm 1 is selected and marked active, so at least one storm is active before the tables
        ' are filled.
        For SharedIndex = 1 To NoStorms
            If ActiveStorm(SharedIndex) Then
                StormIndex = SharedIndex
                Exit For
            End If
        Next
        If StormIndex < 1 Or StormIndex > NoStorms Then
            StormIndex = 1
            ActiveStorm(StormIndex) = True
        End If

        FinishMe = False
        ' Each grid is unbound and emptied before its rows and columns are rebuilt, so reloading
        ' never stacks extra rows. This grid gets Idf columns by 25 rows.
        IDFTable.ItemsSource = Nothing
        IDFTable.RowHeaders.Rows.Clear()
        IDFTable.ColumnHeaders.Columns.Clear()
        IDFTable.Rows.Clear()
        IDFTable.Columns.Clear()
        For SharedIndex = 1 To Idf
            IDFTable.Columns.Add(New C1.WPF.FlexGrid.Column())
        Next
        For SharedIndex = 1 To 25
            IDFTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        Next
        SetupIDFTable()

        Hydro35Table.ItemsSource = Nothing
        Hydro35Table.RowHeaders.Rows.Clear()
        Hydro35Table.ColumnHeaders.Columns.Clear()
        Hydro35Table.Rows.Clear()
        Hydro35Table.Columns.Clear()

        ' Three columns (5, 15 and 60 minutes) by two rows (2-year and 100-year), matching the
        ' headers that SetupHydro35Table writes.
        For SharedIndex = 1 To 3
            Hydro35Table.Columns.Add(New C1.WPF.FlexGrid.Column())
        Next
        For SharedIndex = 1 To 2
            Hydro35Table.Rows.Add(New C1.WPF.FlexGrid.Row())
        Next

        SetupHydro35Table()
        NOAATable.ItemsSource = Nothing
        NOAATable.RowHeaders.Rows.Clear()
        NOAATable.ColumnHeaders.Columns.Clear()
        NOAATable.Rows.Clear()
        NOAATable.Columns.Clear()

        ' The NOAA grid is built as 2 columns by 4 rows.
        For SharedIndex = 1 To 2
            NOAATable.Columns.Add(New C1.WPF.FlexGrid.Column())
        Next
        For SharedIndex = 1 To 4
            NOAATable.Rows.Add(New C1.WPF.FlexGrid.Row())
        Next
        SetupNOAATable()


        ExistingIDFTable.ItemsSource = Nothing
        ExistingIDFTable.RowHeaders.Rows.Clear()
        ExistingIDFTable.ColumnHeaders.Columns.Clear()
        ExistingIDFTable.Rows.Clear()
        ExistingIDFTable.Columns.Clear()
        ' One column per Idf entry and 4 rows. The coefficient grid below uses the same columns
        ' with 5 rows.
        For SharedIndex = 1 To Idf
            ExistingIDFTable.Columns.Add(New C1.WPF.FlexGrid.Column())
        Next
        For SharedIndex = 1 To 4
            ExistingIDFTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        Next
        SetupExistingTable()

        CoeffTable.ItemsSource = Nothing
        CoeffTable.RowHeaders.Rows.Clear()
        CoeffTable.ColumnHeaders.Columns.Clear()
        CoeffTable.Rows.Clear()
        CoeffTable.Columns.Clear()
        For SharedIndex = 1 To Idf
            CoeffTable.Columns.Add(New C1.WPF.FlexGrid.Column())
        Next
        For SharedIndex = 1 To 5
            CoeffTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        Next
        SetupCoeffTable()

        ' Plotting runs after every grid is built, and the title and chart caption are then set
        ' from the current file.
        PlotIDF()
        Title = "Rainfall IDF Wizard - " & IdfFilename
        ChartTitle.Text = IDFChartTitle

        PrecipTable.ItemsSource = Nothing
        PrecipTable.RowHeaders.Rows.Clear()
        PrecipTable.ColumnHeaders.Columns.Clear()
        PrecipTable.Rows.Clear()
        PrecipTable.Columns.Clear()
        ' Two columns more than the IDF grids. The 15 rows include GroupRow entries at indices 1
        ' and 8, and all the others are plain rows.
        For SharedIndex = 1 To Idf + 2
            PrecipTable.Columns.Add(New C1.WPF.FlexGrid.Column())
        Next
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.GroupRow())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())
        PrecipTable.Rows.Add(New C1.WPF.FlexGrid.Row())

        SetUpPrecipTable()
    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnNew.Click
        MainTab.SelectedIndex = 1
        FinishMe = False
        ' Preselects the source option from the stored development method: 1 to 3 existing points,
        ' 4 coefficients with BDE, 5 coefficients with polynomial. Any other value leaves the
        ' options as they were.
        Select Case IDFDevMethod
            Case 1, 2, 3
                OptionExistingPts.IsChecked = True
            Case 4
                OptionCoeff.IsChecked = True
                OptionCoeffBDE.IsChecked = True
            Case 5
                OptionCoeff.IsChecked = True
                OptionCoeffPoly.IsChecked = True
        End Select
        ' Sub-options are enabled only while their parent option is checked. Each option click
        ' handler below repeats these four assignments so the enabled states stay in step.
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    Private Sub OptionMapData_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles OptionMapData.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    Private Sub OptionCoeff_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles OptionCoeff.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    Private Sub OptionExistingPts_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles OptionExistingPts.Click
        OptionHydro35.IsEnabled = OptionMapData.IsChecked
        OptionNOAA.IsEnabled = OptionMapData.IsChecked
        OptionCoeffBDE.IsEnabled = OptionCoeff.IsChecked
        OptionCoeffPoly.IsEnabled = OptionCoeff.IsChecked
    End Sub

    Private Sub Btn1Next_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Btn1Next.Click
        ' With map data checked, Next goes to Hydro35 (tab 2) or NOAA (tab 3). If neither
        ' sub-option is checked, the wizard stays on this tab. The table for existing points or
        ' coefficients is refreshed before its tab is shown.
        If OptionMapData.IsChecked Then
            If OptionHydro35.IsChecked Then
                MainTab.SelectedIndex = 2
            ElseIf OptionNOAA.IsChecked Then
                MainTab.SelectedIndex = 3
            End If
        ElseIf OptionExistingPts.IsChecked Then
            SetupExistingTable()
            MainTab.SelectedIndex = 4

        ElseIf OptionCoeff.IsChecked Then
            SetupCoeffTable()
            MainTab.SelectedIndex = 5
        End If
    End Sub

    Private Sub Btn2Back_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Btn2Back.Click
        ' Returns to the source-selection tab.
        MainTab.SelectedIndex = 1
    End Sub

    Public Sub SetupHydro35Table()
        ' The row header is 100 wide and right-aligned, and each data column is 80 wide and
        ' centred.
        With Hydro35Table.RowHeaders
            .Columns(0).Width = New GridLength(100)
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Right
        End With

        For SharedIndex = 1 To 3
            Hydro35Table.Columns(SharedIndex - 1).Width = New GridLength(80)
            Hydro35Table.Columns(SharedIndex - 1).HorizontalAlignment = HorizontalAlignment.Center
        Next
        With Hydro35Table
            ' Row heights are given as strings and rely on Visual Basic's implicit conversion to
            ' Double.
            .ColumnHeaders.Rows(0).Height = "35"
            .ColumnHeaders.Rows(0).HorizontalAlignment = HorizontalAlignment.Center
            .Columns(0).HorizontalAlignment = HorizontalAlignment.Center
            .ColumnHeaders(0, 0) = "5-min"
            .ColumnHeaders(0, 1) = "15-min"
            .ColumnHeaders(0, 2) = "60-min"
            .RowHeaders(0, 0) = "2-year (" & UnitIn & ")"
            .RowHeaders(1, 0) = "100-year (" & UnitIn & ")"
        End With
        Hydro35Table.Rows(0).Height = "28"
        Hydro35Table.Rows(1).Height = "28"
        ' Entries 2 and 8 of each duration array fill the 2-year and 100-year rows. GetFormat
        ' picks a format string for each value.
        Hydro35Table(0, 0) = Format(Min5(2), GetFormat(Min5(2)))
        Hydro35Table(0, 1) = Format(Min15(2), GetFormat(Min15(2)))
        Hydro35Table(0, 2) = Format(Min60(2), GetFormat(Min60(2)))
        Hydro35Table(1, 0) = Format(Min5(8), GetFormat(Min5(8)))
        Hydro35Table(1, 1) = Format(Min15(8), GetFormat(Min15(8)))
        Hydro35Table(1, 2) = Format(Min60(8), GetFormat(Min60(8)))
        ' The note repeats the current unit so entered amounts match the row headers.
        Hydro35Label3.Content = "Note: Enter rainfall amounts in total " & UnitIn & "."
    End Sub

    Private Sub Btn3Back_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Btn3Back.Click
        ' Goes back from the Hydro35 tab to the source-selection tab.
        MainTab.SelectedIndex = 1
    End Sub

End Class
